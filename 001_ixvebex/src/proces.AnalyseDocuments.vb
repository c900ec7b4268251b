' Parses stored documents for the proces class: payment PDFs become lists of oPlata lines on an
' oSp, and invoice and transport XML is fetched from GridFS, loaded, checked and moved to a new
' stare_tip. Each analyse_ method downloads its own file through a GridFSBucket on db, changes the
' ByRef record it is given and leaves saving it to the caller. The XML paths go through
' loadxmlfromstream, which retries a failed load after re-encoding or stripping characters and, on
' success, swaps the stored GridFS file for the repaired copy. Errors travel as a message string,
' where an empty Eroare means every step so far succeeded. Only the final state switch turns that
' string into a state and text.
Imports System.IO
Imports iTextSharp.text.pdf
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports SharpCompress.Archives
Imports SharpCompress.Archives.Zip
Imports System.Text.RegularExpressions
Imports System.Xml
Imports iTextSharp.text.pdf.parser

Partial Public Class proces

    ''' <summary>
    ''' Runs only for stare_tip 0, 10 or 20 with a PDF present, so records in any other state are
    ''' left untouched. The first label found in detalii selects one parser. Each parser returns as
    ''' soon as it sets state 20, so a document matching two labels is parsed only by the earlier
    ''' block.
    ''' </summary>
    Public Sub analyse_sp(ByRef mySp As oSp)
        Dim mybucket As New GridFSBucket(db)
        ' Starts empty, so a download that throws leaves AttData.Length at 0 and the record ends
        ' at state 10 with no payments.
        Dim AttData(-1) As Byte
        ' Keeps word characters (letters with diacritics included), hyphen, parentheses, dot,
        ' slash and space. It cleans each obligation name, which also drops any carriage returns
        ' left after the line-feed replacement.
        Dim nonwordRegex As New Regex("[^\w\-\(\)\.\/ ]")
        If (mySp.stare_tip = 0) Or (mySp.stare_tip = 10) Or (mySp.stare_tip = 20) Then
            If (mySp.file_PDF <> Object0) Then
                Try
                    AttData = mybucket.DownloadAsBytes(mySp.file_PDF)
                Catch ex As Exception

                End Try
                ' The record is reset and marked failed before parsing. Every early exit below
                ' (empty download, unreadable PDF) therefore leaves state 10 with an empty plati
                ' list, not data from an earlier run.
                mySp.pl_data = Nothing
                mySp.email_sp_id = Nothing
                mySp.email_pl_id = Nothing
                mySp.sms_pl_id = Nothing
                mySp.stare_text = "Analiza a eșuat"
                mySp.stare_tip = 10
                mySp.plati.Clear()

                If AttData.Length > 0 Then
                    Dim sir As String = ""
                    Try
                        Dim pdf As New PdfReader(AttData)
                        Dim pagesnr As Integer = pdf.NumberOfPages
                        For pagenr = 1 To pagesnr
                            ' Pages are joined with a newline. An extraction error ends the
                            ' analysis, and the record stays at state 10.
                            sir = sir & PdfTextExtractor.GetTextFromPage(pdf, pagenr, New SimpleTextExtractionStrategy()) & Environment.NewLine
                        Next
                    Catch ex As Exception
                        Exit Sub
                    End Try

                    If mySp.detalii.Contains("Somatii si Titluri executorii") = True Then
                        ' Matches a whole line of the form "Nr. <digits> din dd.mm.yyyy". Only the
                        ' first such line in the text is used.
                        Dim myRegex As New Regex("^Nr. \d+ din \d{2}\.\d{2}\.\d{4}$", RegexOptions.Multiline)
                        Dim myMatch As Match = myRegex.Match(sir)
                        If myMatch.Success Then
                            mySp.docnr = "SOMATIE " & myMatch.Groups(0).Captures(0).Value
                        Else
                            mySp.docnr = "?"
                        End If
                        ' Payment lines are taken only from text between "a se vira suma" and the
                        ' next "TOTAL", and each such block is scanned on its own.
                        myRegex = New Regex("a se vira suma(.+?)TOTAL", RegexOptions.Singleline)
                        myMatch = myRegex.Match(sir)
                        While myMatch.Success
                            Dim seg As String = myMatch.Groups(1).Captures(0).Value
                            ' Each match runs from a line start to a line ending in a reference,
                            ' an amount and a treasury account. The obligation name is therefore
                            ' all the text since the previous match and may span several lines.
                            ' Group 2 is the amount and group 3 the account.
                            Dim detRegex As New Regex("^([\s\S]+?)\w{1,2} \d+ din data\s\d{2}\.\d{2}\.\d{4}\s([\d.]+) (RO\d{2}TREZ[A-Z0-9]{16})$", RegexOptions.Multiline)
                            Dim detMatch As Match = detRegex.Match(seg)
                            While detMatch.Success
                                Dim xPlata As New oPlata
                                xPlata.cui = mySp.cui
                                xPlata.buget = detMatch.Groups(3).Captures(0).Value
                                xPlata.oblig = nonwordRegex.Replace(detMatch.Groups(1).Captures(0).Value.ToString.Replace(vbLf, " ").Trim, "")
                                ' Dots are thousand separators here, so "12.345" becomes 12345.
                                xPlata.val = Long.Parse(detMatch.Groups(2).Captures(0).Value.ToString.Replace(".", ""))
                                mySp.plati.Add(xPlata)
                                detMatch = detMatch.NextMatch
                            End While
                            myMatch = myMatch.NextMatch
                        End While
                        mySp.stare_tip = 20
                        mySp.stare_text = "Mesaj OK"
                        Exit Sub
                    End If


                    If mySp.detalii.Contains("Decizii de calcul accesorii") = True Then
                        Dim myRegex As New Regex("^Nr. \d+ din \d{2}\.\d{2}\.\d{4}$", RegexOptions.Multiline)
                        Dim myMatch As Match = myRegex.Match(sir)
                        If myMatch.Success Then
                            mySp.docnr = "DECIZIE " & myMatch.Groups(0).Captures(0).Value
                        Else
                            mySp.docnr = "?"
                        End If
                        ' Same block scan as above, but the block ends at "Total" written with a
                        ' capital and lower-case letters.
                        myRegex = New Regex("a se vira suma calculată(.+?)Total", RegexOptions.Singleline)
                        myMatch = myRegex.Match(sir)
                        While myMatch.Success
                            Dim seg As String = myMatch.Groups(1).Captures(0).Value
                            ' A line ends in two whole numbers and an account, and the two numbers
                            ' are added. For example, "... 150 25 RO..." gives val 175.
                            Dim detRegex As New Regex("^([\s\S]+?)(\d+) (\d+) (RO\d{2}TREZ[A-Z0-9]{16})$", RegexOptions.Multiline)
                            Dim detMatch As Match = detRegex.Match(seg)
                            While detMatch.Success
                                Dim xPlata As New oPlata
                                xPlata.cui = mySp.cui
                                xPlata.buget = detMatch.Groups(4).Captures(0).Value
                                xPlata.oblig = nonwordRegex.Replace(detMatch.Groups(1).Captures(0).Value.ToString.Replace(vbLf, " ").Trim, "")
                                xPlata.val = Long.Parse(detMatch.Groups(2).Captures(0).Value) + Long.Parse(detMatch.Groups(3).Captures(0).Value)
                                mySp.plati.Add(xPlata)
                                detMatch = detMatch.NextMatch
                            End While
                            myMatch = myMatch.NextMatch
                        End While
                        mySp.stare_tip = 20
                        mySp.stare_text = "Mesaj OK"
                        Exit Sub
                    End If


                    If mySp.detalii.Contains("Obligatii de plata") = True Then
                        ' docnr takes the rest of the line after "Document generat la data ", with
                        ' slashes turned into dots.
                        Dim myRegex As New Regex("^Document generat la data (.+$)", RegexOptions.Multiline)
                        Dim myMatch As Match = myRegex.Match(sir)
                        If myMatch.Success Then
                            mySp.docnr = "Obligatii de plata din situatia generata la " & myMatch.Groups(1).Captures(0).Value.ToString.Replace("/", ".")
                        Else
                            mySp.docnr = "?"
                        End If
                        ' The header must be followed directly by a line feed, so the block starts
                        ' on the line after "Suma neachitata (lei)".
                        myRegex = New Regex("Suma neachitata \(lei\)\n(.+?)Total suma obligatii de plata", RegexOptions.Singleline)
                        myMatch = myRegex.Match(sir)
                        While myMatch.Success
                            Dim seg As String = myMatch.Groups(1).Captures(0).Value
                            ' Here the account comes before the amount, and the amount may be
                            ' negative. For example, a line ending "RO... -40" gives val -40.
                            Dim detRegex As New Regex("^([\s\S]+?)(RO\d{2}TREZ[A-Z0-9]{16}) (-?\d+)$", RegexOptions.Multiline)
                            Dim detMatch As Match = detRegex.Match(seg)
                            While detMatch.Success
                                Dim xPlata As New oPlata
                                xPlata.cui = mySp.cui
                                xPlata.buget = detMatch.Groups(2).Captures(0).Value
                                xPlata.oblig = nonwordRegex.Replace(detMatch.Groups(1).Captures(0).Value.ToString.Replace(vbLf, " ").Trim, "")
                                xPlata.val = Long.Parse(detMatch.Groups(3).Captures(0).Value.ToString)
                                mySp.plati.Add(xPlata)
                                detMatch = detMatch.NextMatch
                            End While
                            myMatch = myMatch.NextMatch
                        End While
                        mySp.stare_tip = 20
                        mySp.stare_text = "Mesaj OK"
                        Exit Sub
                    End If


                    If mySp.detalii.Contains("Decizie de impunere anuala") = True Then
                        ' The registration-number line must be followed at once by the "Data ..."
                        ' line. Slashes in the date part are turned into dots.
                        Dim myRegex As New Regex("^Nr. înregistrare (\d+)\nData (.+)$", RegexOptions.Multiline)
                        Dim myMatch As Match = myRegex.Match(sir)
                        If myMatch.Success Then
                            mySp.docnr = "DECIZIE Nr. " & myMatch.Groups(1).Captures(0).Value & " din " & myMatch.Groups(2).Captures(0).Value.ToString.Replace("/", ".")
                        Else
                            mySp.docnr = "?"
                        End If
                        ' Singleline lets .+? cross lines from the account text to "Suma (lei)".
                        ' Up to two accounts and two sums are captured. Only the first match in
                        ' the document is used, so this block yields at most two payments.
                        myRegex = New Regex("contului de venituri bugetare (RO\d{2}TREZ[A-Z0-9]{16})(?: (RO\d{2}TREZ[A-Z0-9]{16}))?.+?Suma \(lei\) (\d+)(?: (\d+))?", RegexOptions.Singleline)
                        myMatch = myRegex.Match(sir)
                        If myMatch.Success = True Then
                            Dim xPlata As New oPlata
                            xPlata.cui = mySp.cui
                            xPlata.buget = myMatch.Groups(1).Captures(0).Value
                            xPlata.oblig = "Regularizari CAS"
                            xPlata.val = Long.Parse(myMatch.Groups(3).Captures(0).Value.ToString)
                            ' Two sums give two lines. The first is named "Regularizari CASS", and
                            ' the second, on the second account (the first when there is only
                            ' one), is named "Regularizari CAS".
                            If myMatch.Groups(4).Captures.Count = 1 Then
                                ' Example: with "Suma (lei) 900 400", the first line gets 900 and
                                ' the second gets 400.
                                xPlata.oblig = xPlata.oblig & "S"
                                mySp.plati.Add(xPlata)
                                xPlata = New oPlata
                                xPlata.cui = mySp.cui
                                xPlata.buget = If(myMatch.Groups(2).Success, myMatch.Groups(2).Value, myMatch.Groups(1).Value)
                                xPlata.oblig = "Regularizari CAS"
                                xPlata.val = Long.Parse(myMatch.Groups(4).Captures(0).Value.ToString)
                            Else
                                ' With a single sum, the name depends on whether "sanatate"
                                ' appears anywhere in the PDF text, not only near the sum.
                                If sir.Contains("sanatate") = True Then
                                    xPlata.oblig = xPlata.oblig & "S"
                                End If
                            End If
                            mySp.plati.Add(xPlata)

                        End If
                        ' State 20 is set even when the regex finds nothing, which leaves plati
                        ' empty.
                        mySp.stare_tip = 20
                        mySp.stare_text = "Mesaj OK"
                        Exit Sub

                    End If

                    ' A detalii value that matches none of the labels still reaches state 20, with
                    ' no payments and docnr unchanged.
                    mySp.stare_tip = 20
                    mySp.stare_text = "Mesaj OK"

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gets the invoice XML from the ZIP (states 5, 20, 21) or from the stored XML file, loads it,
    ''' lets analyse_faxml read it and then maps the outcome to a new state. States other than 0, 5,
    ''' 20 and 21 keep their state and text, even though fields may have been filled.
    ''' </summary>
    Public Sub analyse_fa(ByRef myFa As oFa)
        'Ia continut pentru faXml
        Dim mybucket As New GridFSBucket(db)
        Dim faxml As New XmlDocument 'fisier interogat la ANAF
        Dim Eroare As String = ""
        Dim AttContent As New MemoryStream
        If (myFa.stare_tip = 5 Or myFa.stare_tip = 20 Or myFa.stare_tip = 21) AndAlso myFa.file_ZIP <> Object0 Then
            Dim msZIP As New MemoryStream
            ' This download sits outside the Try, so a failure here reaches the caller.
            mybucket.DownloadToStream(myFa.file_ZIP, msZIP)
            ' Rewinds after the download so that ZipArchive reads from the start.
            msZIP.Position = 0
            Try
                Using zip As ZipArchive = ZipArchive.Open(msZIP)
                    For Each entry In zip.Entries
                        Dim mycontentstream As Stream = entry.OpenEntryStream()
                        Dim mycontent As New MemoryStream
                        mycontentstream.CopyTo(mycontent)
                        mycontent.Position = 0
                        ' Entries whose name contains "semnatura" are skipped. All other entries
                        ' are appended one after another into AttContent, so it holds a single XML
                        ' only when the archive has one such entry.
                        If entry.Key.IndexOf("semnatura") = -1 Then
                            mycontent.CopyTo(AttContent)
                        End If
                        mycontentstream.Close()
                    Next
                End Using
                If myFa.tip <> "E" Then
                    ' The extracted XML is stored only once: an existing file_XML is kept, and
                    ' invoices of tip "E" never get one from here.
                    If AttContent.Length > 0 AndAlso myFa.file_XML = Object0 Then
                        ' Rewound because the copies above left the position at the end.
                        AttContent.Position = 0
                        myFa.file_XML = mybucket.UploadFromStream(myFa._id.ToString & "_fact.xml", AttContent)
                        myFa.file_hash = gethash(AttContent)
                    End If
                End If
            Catch ex As Exception
                Eroare = ex.Message
            End Try
            msZIP.Close()
        ElseIf myFa.file_XML <> Object0 Then
            ' Without a ZIP path the stored XML is used. If neither exists, AttContent stays
            ' empty, the load below fails and the record takes its error branch.
            mybucket.DownloadToStream(myFa.file_XML, AttContent)
        End If
        If Eroare = "" Then
            Try
                ' The empty second argument leaves myDe unset, so any repaired XML is written back
                ' for this invoice only.
                faxml = loadxmlfromstream(AttContent, , myFa)
            Catch ex As Exception
                Eroare = " XML: " & ex.Message
            End Try
        End If
        AttContent.Close()
        'Continut ia factura
        If Eroare = "" Then
            Eroare = analyse_faxml(faxml, myFa)
            If Eroare = "" Then
                ' The firm name is filled from the cf collection, keyed by cui, only while it is
                ' still empty. An unknown cui gives "?".
                If (myFa.firma = "") AndAlso (myFa.cui > 0) Then
                    Dim Cf As oCf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", myFa.cui)).FirstOrDefault
                    If Not IsNothing(Cf) Then
                        myFa.firma = Cf.firma
                    Else
                        myFa.firma = "?"
                    End If
                End If
            End If
        End If
        Select Case myFa.stare_tip
            Case 0
                'Verifica access
                If Eroare = "" Then
                    ' u2access runs only for new records (state 0), and only when the file parsed.
                    ' A non-empty result becomes the failure text.
                    Eroare = u2access(myFa.usn, myFa.cui, "Facturi", True)
                End If
                'A fost verificat access
                If Eroare = "" Then
                    ' On success the record gets one day (time_stop) to move on. On failure it is
                    ' kept for thirty days.
                    myFa.time_stop = Now.AddDays(1)
                    If mySet.verifde = True Then
                        myFa.stare_tip = 2
                        myFa.stare_text = "Așteaptă verificarea"
                    Else
                        myFa.stare_tip = 3
                        myFa.stare_text = "Așteaptă transmiterea"
                    End If
                Else
                    myFa.stare_tip = 10
                    myFa.stare_text = "Analiza fișierului " & myFa.filename & ".xml a eșuat: " & Eroare
                    myFa.time_start = Nothing
                    myFa.time_stop = Now.AddDays(30)
                End If
            Case 5, 20, 21
                'Verificat access
                If Eroare = "" Then
                    myFa.stare_tip = 20
                    ' Example: a parsed reply with standard "RASP" ends at 21 "Mesaj OK"; any
                    ' other standard ends at 20 "Răspuns OK".
                    If myFa.standard = "RASP" Then
                        myFa.stare_text = "Mesaj OK"
                        myFa.stare_tip = 21
                    Else
                        myFa.stare_text = "Răspuns OK"
                    End If
                    myFa.time_start = Nothing
                    myFa.time_stop = Nothing
                    Dim col As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
                Else
                    ' A file that fails here after reaching 5, 20 or 21 is marked 32, not 10.
                    myFa.stare_tip = 32
                    myFa.stare_text = "Fișier alterat: " & Eroare
                    myFa.time_start = Nothing
                    myFa.time_stop = Now.AddDays(30)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Follows analyse_fa for transports but works only from an already stored XML; without
    ''' file_XML nothing changes, state included. Unlike analyse_fa, firma is overwritten from cf
    ''' whenever cui is positive.
    ''' </summary>
    Public Sub analyse_tr(ByRef myTr As oTr)
        Dim mybucket As New GridFSBucket(db)
        Dim faxml As New XmlDocument 'fisier interogat la ANAF
        Dim Eroare As String = ""
        Dim AttContent As New MemoryStream
        If myTr.file_XML <> Object0 Then
            mybucket.DownloadToStream(myTr.file_XML, AttContent)
            Try
                ' The two empty arguments put myTr in the fourth slot, so any repair is stored as
                ' _tran.xml.
                faxml = loadxmlfromstream(AttContent, , , myTr)
            Catch ex As Exception
                Eroare = " XML: " & ex.Message
            End Try
            AttContent.Close()
            If Eroare = "" Then
                Eroare = analyse_trxml(faxml, myTr)
                If Eroare = "" Then
                    If myTr.cui > 0 Then
                        Dim Cf As oCf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", myTr.cui)).FirstOrDefault
                        If Not IsNothing(Cf) Then
                            myTr.firma = Cf.firma
                        Else
                            myTr.firma = "?"
                        End If
                    End If
                End If
            End If
            Select Case myTr.stare_tip
                Case 0
                    'Verifica access
                    If Eroare = "" Then
                        Eroare = u2access(myTr.usn, myTr.cui, "Transporturi", True)
                    End If
                    'A fost verificat access
                    If Eroare = "" Then
                        myTr.time_stop = Now.AddDays(1)
                        If mySet.verifde = True Then
                            myTr.stare_tip = 2
                            myTr.stare_text = "Așteaptă verificarea"
                        Else
                            myTr.stare_tip = 3
                            myTr.stare_text = "Așteaptă transmiterea"
                        End If
                    Else
                        myTr.stare_tip = 10
                        myTr.stare_text = "Analiza fișierului " & myTr.filename & ".xml a eșuat: " & Eroare
                        myTr.time_start = Nothing
                        myTr.time_stop = Now.AddDays(30)
                    End If
                Case 5, 20, 21
                    'Verificat access
                    If Eroare = "" Then
                        ' Transports have no RASP case, so every good file here ends at 20.
                        myTr.stare_tip = 20
                        myTr.stare_text = "Răspuns OK"
                        myTr.time_start = Nothing
                        myTr.time_stop = Nothing
                        Dim col As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
                    Else
                        myTr.stare_tip = 32
                        myTr.stare_text = "Fișier alterat: " & Eroare
                        myTr.time_start = Nothing
                        myTr.time_stop = Now.AddDays(30)
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Loads XML from the start of ms. Only errors whose message contains "encoding" or
    ''' "hexadecimal" trigger a repair; any other error is rethrown as a new Exception carrying just
    ''' the message. Callers pass at most one of myDe, myFa and myTr, and that record receives the
    ''' repaired file.
    ''' </summary>
    Private Function loadxmlfromstream(ByVal ms As MemoryStream, Optional ByRef myDe As oDe = Nothing, Optional ByRef myFa As oFa = Nothing, Optional ByRef myTr As oTr = Nothing) As XmlDocument
        'incarca faxml
        Dim Eroare As String = ""
        Dim theXML As New XmlDocument
        Try
            ms.Position = 0
            theXML.Load(ms)
        Catch ex As Exception
            Eroare = ex.Message
        End Try
        ' Both repairs can run in turn. If the re-encoded load still fails with a "hexadecimal"
        ' message, the second repair starts again from the original bytes in ms, not from the
        ' converted copy.
        If Eroare.Contains("encoding") Or Eroare.Contains("hexadecimal") Then
            ms.Position = 0
            Dim copyContent As New MemoryStream
            ' The bytes are read as Text.Encoding.Default, rewritten as UTF-8 and loaded again.
            If Eroare.Contains("encoding") Then
                'converteste continutul mesajului in UTF8
                Dim bytes As Byte() = Text.Encoding.Convert(Text.Encoding.Default, Text.Encoding.UTF8, ms.ToArray)
                'copiaza arrayul de bytes in noul memorystream
                copyContent = New MemoryStream(bytes)
                Try
                    copyContent.Position = 0
                    theXML.Load(copyContent)
                    Eroare = ""
                Catch ex As Exception
                    Eroare = ex.Message
                End Try
            End If
            If Eroare.Contains("hexadecimal") Then
                Dim codedtext As String = Text.Encoding.UTF8.GetString(ms.ToArray)
                ' Removes every character outside the allowed XML set, such as control characters
                ' below \x20 other than tab, line feed and carriage return. Surrogates are kept.
                Dim cleanstring As String = Regex.Replace(codedtext, "[^\x09\x0A\x0D\x20-\uD7FF\uD800-\uDFFF\uE000-\uFFFD]", "")
                'copiaza arrayul de bytes in noul memorystream
                copyContent = New MemoryStream(Text.Encoding.UTF8.GetBytes(cleanstring))
                Try
                    copyContent.Position = 0
                    theXML.Load(copyContent)
                    Eroare = ""
                Catch ex As Exception
                    Eroare = ex.Message
                End Try
            End If
            ' The stored GridFS file is replaced only after a repaired load succeeds. The repaired
            ' copy is uploaded as <_id>_decl.xml, _fact.xml or _tran.xml and the old file is then
            ' deleted. Invoices of tip "E" keep their stored file.
            If Eroare = "" Then
                Dim mybucket As New GridFSBucket(db)
                ' Rewound because Load read copyContent to its end.
                copyContent.Position = 0
                If Not IsNothing(myDe) Then 'se incarca un XML de Declaration
                    Dim oldXml = myDe.file_XML
                    myDe.file_XML = mybucket.UploadFromStream(myDe._id.ToString & "_decl.xml", copyContent)
                    ' The old file is deleted only after the upload returns its new id. A failing
                    ' upload therefore leaves file_XML pointing at the old file.
                    mybucket.Delete(oldXml)
                    ' The hash is computed from ms, the bytes as first stored, while the uploaded
                    ' file is the repaired copy.
                    myDe.file_hash = gethash(ms)
                End If
                If Not IsNothing(myFa) Then 'se incarca un XML de Factura
                    If (myFa.tip) <> "E" Then
                        Dim oldXml = myFa.file_XML
                        myFa.file_XML = mybucket.UploadFromStream(myFa._id.ToString & "_fact.xml", copyContent)
                        mybucket.Delete(oldXml)
                        myFa.file_hash = gethash(ms)
                    End If
                End If
                If Not IsNothing(myTr) Then 'se incarca un XML de Tran
                    Dim oldXml = myTr.file_XML
                    myTr.file_XML = mybucket.UploadFromStream(myTr._id.ToString & "_tran.xml", copyContent)
                    mybucket.Delete(oldXml)
                    myTr.file_hash = gethash(ms)
                End If
            End If
            copyContent.Close()
        End If
        If Eroare <> "" Then
            Throw New Exception(Eroare)
        End If
        Return theXML
    End Function
    ''' <summary>
    ''' Does the same repairs as loadxmlfromstream, but for a declaration file on disk. It works
    ''' through a temporary file under AppData &amp; "temp\" named after the record's _id.
    ''' </summary>
    Private Function loadxmlfromfile(ByVal f As String, ByRef myDe As oDe) As XmlDocument
        'incarca faxml
        Dim Eroare As String = ""
        Dim theXML As New XmlDocument
        Try
            theXML.Load(f)
        Catch ex As Exception
            Eroare = ex.Message
        End Try
        If Eroare.Contains("encoding") Or Eroare.Contains("hexadecimal") Then
            Dim fNewContent As String = AppData & "temp\" & myDe._id.ToString & "_new.xml"
            If Eroare.Contains("encoding") Then
                ' Copies in 4096-character chunks, reading with Text.Encoding.Default and writing
                ' UTF-8, so the whole file is never held in memory at once.
                Using sr As New StreamReader(f, System.Text.Encoding.Default)
                    Using sw As New StreamWriter(fNewContent, False, System.Text.Encoding.UTF8)
                        Dim buffer(4095) As Char
                        While True
                            Dim bytesRead As Integer = sr.Read(buffer, 0, buffer.Length)
                            If bytesRead = 0 Then Exit While
                            sw.Write(buffer, 0, bytesRead)
                        End While
                    End Using
                End Using
                Try
                    theXML.Load(fNewContent)
                    Eroare = ""
                Catch ex As Exception
                    Eroare = ex.Message
                End Try
            End If
            If Eroare.Contains("hexadecimal") Then
                ' Starts again from the original file f and overwrites the temporary file, so this
                ' step replaces any output of the encoding repair.
                Using fileStream As New FileStream(f, FileMode.Open)
                    Using fs1 As New FileStream(fNewContent, FileMode.Create, FileAccess.Write)
                        Dim buffer(4095) As Byte
                        ' One decoder is kept across reads. A multi-byte UTF-8 character split
                        ' between two 4096-byte chunks is held back and decoded with the next
                        ' chunk.
                        Dim utf8Decoder As Text.Decoder = Text.Encoding.UTF8.GetDecoder()
                        While True
                            Dim bytesRead As Integer = fileStream.Read(buffer, 0, buffer.Length)
                            If bytesRead = 0 Then Exit While
                            Dim chars(utf8Decoder.GetCharCount(buffer, 0, bytesRead) - 1) As Char
                            utf8Decoder.GetChars(buffer, 0, bytesRead, chars, 0)
                            Dim codedtext As String = New String(chars)
                            Dim cleanstring As String = Regex.Replace(codedtext, "[^\x09\x0A\x0D\x20-\uD7FF\uD800-\uDFFF\uE000-\uFFFD]", "")
                            Dim newbuffer As Byte() = Text.Encoding.UTF8.GetBytes(cleanstring)
                            fs1.Write(newbuffer, 0, newbuffer.Length)
                        End While
                    End Using
                End Using

                Try
                    theXML.Load(fNewContent)
                    Eroare = ""
                Catch ex As Exception
                    Eroare = ex.Message
                End Try
            End If
            If Eroare = "" Then
                ' The repaired temporary file, not f, is uploaded as the new _decl.xml.
                Using fileStream As New FileStream(fNewContent, FileMode.Open)
                    Dim mybucket As New GridFSBucket(db)
                    fileStream.Position = 0
                    Dim oldXml = myDe.file_XML
                    myDe.file_XML = mybucket.UploadFromStream(myDe._id.ToString & "_decl.xml", fileStream)
                    mybucket.Delete(oldXml)
                    myDe.file_hash = gethash(fileStream)
                End Using
            End If
            ' The temporary file is deleted once the repair attempts end, before the error check
            ' below.
            File.Delete(fNewContent)
        End If
        If Eroare <> "" Then
            Throw New Exception(Eroare)
        End If
        Return theXML
    End Function
End Class
