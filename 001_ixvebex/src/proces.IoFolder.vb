' Polls a configured folder for request text files whose names start with "in", answers each
' request line from the MongoDB collections "de", "fa" and "tr", and writes the answers to a
' matching "out" file in the same folder. bgt_folderio reads and deletes each input file, then
' tests every line against four regular expressions. D, F and T query lines build filter lists for
' their collection, and F or T lines naming an .xml file convert that file to PDF. Stored XML, ZIP
' or PDF content of matching records can be written into the folder through fileiosave. inIoFolder
' checks file names taken from request lines before they are read or written.
Imports IO = System.IO
Imports ixvebex.Extensions
Imports MongoDB.Driver
Imports ixvebex.belrilix
Imports System.IO
Imports SharpCompress
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Security.Cryptography
Imports System.Text

Partial Public Class proces


    ''' <summary>
    ''' Does nothing unless mySet.iofolder is set and exists. The progress report carries step 0 and
    ''' the text "Folder I/O". Cancellation is read from bgt after each request line.
    ''' </summary>
    Private Sub bgt_folderio()
        If mySet.iofolder <> "" AndAlso Directory.Exists(mySet.iofolder) Then
            bgt.ReportProgress(0, New Object() {0, "Folder I/O"})
            ' Only the top directory is scanned. The "in" prefix test is case-sensitive, so
            ' "IN1.txt" is skipped, and the "out" files written here never match it.
            For Each myfile As System.IO.FileInfo In New IO.DirectoryInfo(mySet.iofolder).GetFiles("*.txt", IO.SearchOption.TopDirectoryOnly)
                If myfile.Name.StartsWith("in") Then
                    ' The request is read in full before the file is deleted, so its lines are
                    ' already in memory and the file is handled only once.
                    Dim myin As String = File.ReadAllText(myfile.FullName)
                    Try
                        File.Delete(myfile.FullName)
                    Catch ex As Exception
                        ' Exit For leaves the loop over files, so a file that cannot be deleted
                        ' stops this run before it or any later file in the listing is processed.
                        Exit For
                    End Try
                    ' The collection handles are fetched once per input file and shared by all of
                    ' its lines.
                    Dim de_col As MongoDB.Driver.IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
                    Dim fa_col As MongoDB.Driver.IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
                    Dim tr_col As MongoDB.Driver.IMongoCollection(Of oTr) = db.GetCollection(Of oTr)("tr")
                    ' Empty entries are dropped, so blank lines produce no reply at all, not even
                    ' MALFORMAT.
                    Dim input() As String = myin.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                    ' myout gathers the reply for the whole file. mask gathers the reply for the
                    ' current line, which can span several result lines.
                    Dim myout As String = ""
                    For i = 0 To input.Length - 1
                        Dim mask As String = ""
                        Dim ents As String = ""
                        Dim luna As String = ""
                        Dim an As String = ""
                        Dim zile As String = ""
                        Dim tip As String = ""
                        Dim flag As String = ""
                        ' A D line has exactly seven fields: D;cui;year;month;day;tip;flag. The
                        ' cui, date and tip fields may be empty, and flag must be capital letters.
                        ' Example: "D;12345678;2024;03;;ULTIM;Y" matches, while a lowercase tip or
                        ' an empty flag does not.
                        Dim re As New System.Text.RegularExpressions.Regex("^D;(?:\d{2,13})?;(?:\d{4})?;(?:\d{2})?;(?:\d{2})?;(?:[A-Z]{1}\d{1,4}[A-Z]?|DAC6|ULTIM|\d+)?;(?:[A-Z]+)$", RegexOptions.Singleline)
                        If re.IsMatch(input(i)) Then
                            ' The pattern fixes seven fields, so indexes 0 to 6 always exist.
                            Dim splits() As String = input(i).Split(";"c)
                            ents = splits(1)
                            an = splits(2)
                            luna = splits(3)
                            zile = splits(4)
                            tip = splits(5)
                            flag = splits(6)
                            Dim all_de_id As New List(Of String)
                            Dim de_filter As New List(Of FilterDefinition(Of oDe))
                            ' The pattern limits ents to 2–13 digits, so CLng fits. An empty ents
                            ' applies no cui filter.
                            If ents <> "" Then de_filter.Add(Builders(Of oDe).Filter.Eq(Of Long)("cui", CLng(ents)))
                            Dim mydes As List(Of oDe)
                            ' ULTIM takes precedence over the date fields and returns only the
                            ' newest record by _id, filtered by cui when one is given.
                            If tip = "ULTIM" Then
                                mydes = de_col.Find(Builders(Of oDe).Filter.And(de_filter)).Sort(Builders(Of oDe).Sort.Descending("_id")).Limit(1).ToList
                            ElseIf an <> "" AndAlso luna <> "" AndAlso zile <> "" Then
                                Dim mydt As DateTime = Date.MinValue
                                ' The date is read as local midnight. If parsing fails, mydt stays
                                ' Date.MinValue and the 2011 test adds no filter. Example: 2024,
                                ' 03, 15 selects from 2024-03-15 00:00 up to but excluding
                                ' 2024-03-16 00:00, both converted to UTC.
                                DateTime.TryParseExact(an & "." & luna & "." & zile, "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeLocal, mydt)
                                If mydt > #1/1/2011# Then
                                    de_filter.Add(Builders(Of oDe).Filter.Gte(Of DateTime)("recip_data", mydt.ToUniversalTime))
                                    de_filter.Add(Builders(Of oDe).Filter.Lt(Of DateTime)("recip_data", (mydt.AddDays(1)).ToUniversalTime))
                                End If
                            ElseIf an <> "" AndAlso luna <> "" Then
                                ' With year and month but no day, the luna field is matched
                                ' exactly as text, for example "2024.03".
                                de_filter.Add(Builders(Of oDe).Filter.Eq(Of String)("luna", an & "." & luna))
                            ElseIf zile <> "" Then
                                ' With only the day field filled, it counts days back from today's
                                ' local midnight: "07" keeps records received in the last seven
                                ' days.
                                de_filter.Add(Builders(Of oDe).Filter.Gte(Of DateTime)("recip_data", Date.Today.AddDays(-Integer.Parse(zile)).ToUniversalTime))
                            End If
                            ' A positive number selects by recip_id. Any other tip, including "0",
                            ' is compared with the tip field as text.
                            If tip <> "" AndAlso tip <> "ULTIM" Then
                                Dim recip_id As Long = 0
                                Long.TryParse(tip, recip_id)
                                If recip_id > 0 Then
                                    de_filter.Add(Builders(Of oDe).Filter.Eq(Of Long)("recip_id", recip_id))
                                Else
                                    de_filter.Add(Builders(Of oDe).Filter.Eq(Of String)("tip", tip))
                                End If
                            End If
                            ' The newest-first order by _id decides which record wins the
                            ' duplicate check below.
                            If tip <> "ULTIM" Then mydes = de_col.Find(Builders(Of oDe).Filter.And(de_filter)).Sort(Builders(Of oDe).Sort.Descending("_id")).ToList
                            For Each myde As oDe In mydes
                                ' all_de_id collects tip values, so only the newest record for
                                ' each tip yields a line.
                                If Not all_de_id.Contains(myde.tip) Then
                                    all_de_id.Add(myde.tip)
                                    ' The period defaults to "0001;01;" with an empty day. A
                                    ' seven-character luna such as "2024.03" becomes "2024;03;".
                                    ' When the request's day field was filled, the receipt date
                                    ' replaces both as "yyyy;MM;dd".
                                    Dim sluna As String = "0001;01;"
                                    If myde.luna.Length = 7 Then sluna = myde.luna.Replace(".", ";") + ";"
                                    If zile <> "" Then sluna = myde.recip_data.toRomanianTime.ToString("yyyy;MM;dd")
                                    ' With the fields appended below, a line reads like
                                    ' "D;<cui>;2024;03;;<tip>;XD;<recip_id>;2024-04-02;OK".
                                    mask += "D;" & myde.cui & ";" & sluna & ";" & myde.tip & ";"
                                    Dim moreinfo As String = ""
                                    ' An S anywhere in the flag is passed to fileiosave for each
                                    ' saved file and also adds S to the answer code.
                                    Dim secret As Boolean = flag.Contains("S")
                                    ' Files are written only when the flag is not exactly "N" and
                                    ' stare_tip is 20 or 21. Y requests all three files, X the
                                    ' XML, D the PDF, R the file_recip PDF, and P both PDFs. A
                                    ' letter is recorded only when the field differs from Object0
                                    ' and fileiosave returns True.
                                    If flag <> "N" AndAlso (myde.stare_tip = 20 Or myde.stare_tip = 21) Then
                                        Dim bucket = New MongoDB.Driver.GridFS.GridFSBucket(db)
                                        ' An exception skips the remaining saves for this record
                                        ' without a message, but letters already earned stay in
                                        ' moreinfo.
                                        Try
                                            If flag.Contains("Y") Or flag.Contains("X") Then
                                                If myde.file_XML <> Object0 AndAlso fileiosave(myde.file_XML, mySet.iofolder & "\D_" & myde.recip_id & ".xml", secret, myde.cui) Then moreinfo += "X"
                                            End If
                                            If flag.Contains("Y") Or flag.Contains("D") Or flag.Contains("P") Then
                                                If myde.file_PDF <> Object0 AndAlso fileiosave(myde.file_PDF, mySet.iofolder & "\D_" & myde.recip_id & ".pdf", secret, myde.cui) Then moreinfo += "D"
                                            End If
                                            If flag.Contains("Y") Or flag.Contains("R") Or flag.Contains("P") Then
                                                If myde.file_recip <> Object0 AndAlso fileiosave(myde.file_recip, mySet.iofolder & "\R_" & myde.recip_id & ".pdf", secret, myde.cui) Then moreinfo += "R"
                                            End If
                                            ' When all three saves succeed under Y, the code
                                            ' becomes "Y". A partial result keeps its letters, for
                                            ' example "XR".
                                            If flag.Contains("Y") AndAlso moreinfo = "XDR" Then moreinfo = "Y"
                                        Catch ex As Exception
                                        End Try
                                    End If
                                    ' "N" means nothing was written. S is added only after at
                                    ' least one save, so flag "XS" with a saved XML gives "XS".
                                    If moreinfo = "" Then
                                        moreinfo = "N"
                                    ElseIf secret Then
                                        moreinfo += "S"
                                    End If
                                    mask += moreinfo & ";" & myde.recip_id & ";" & myde.recip_data.toRomanianTime().ToString("yyyy-MM-dd") & ";"
                                    ' stare_tip 0–5 reports PROCESARE and 19–21 reports OK. The
                                    ' middle group copies stare_text with semicolons and line
                                    ' breaks removed, so the line keeps its field count. Any other
                                    ' code leaves the last field empty.
                                    Select Case myde.stare_tip
                                        Case 0, 1, 2, 3, 4, 5
                                            mask += "PROCESARE"
                                        Case 10, 11, 12, 13, 14, 22, 30, 31, 32
                                            mask += Regex.Replace(myde.stare_text, "[;\r\n]", "")
                                        Case 19, 20, 21
                                            mask += "OK"
                                    End Select
                                    mask += Environment.NewLine
                                End If
                            Next
                            ' An empty result echoes the request fields with N, id 0, date
                            ' 0001-01-01 and INEXISTENT, so every valid D line gets at least one
                            ' answer line.
                            If mydes.Count = 0 Then mask += "D;" & ents & ";" & an & ";" & luna & ";" & zile & ";" & tip & ";N;0;0001-01-01;INEXISTENT" & Environment.NewLine
                        End If
                        ' F lines use the same seven-field layout, but the sixth field may be any
                        ' text without a semicolon, including empty.
                        Dim re2 As New System.Text.RegularExpressions.Regex("^F;(?:\d{2,13})?;(?:\d{4})?;(?:\d{2})?;(?:\d{2})?;[^;]*;(?:[A-Z]+)$", RegexOptions.Singleline)
                        If re2.IsMatch(input(i)) Then
                            Dim splits() As String = input(i).Split(";"c)
                            ents = splits(1)
                            an = splits(2)
                            luna = splits(3)
                            zile = splits(4)
                            tip = splits(5)
                            flag = splits(6)
                            Dim fa_filt As New List(Of FilterDefinition(Of oFa))
                            If ents <> "" Then fa_filt.Add(Builders(Of oFa).Filter.Eq(Of Long)("cui", CLng(ents)))
                            Dim myfa As List(Of oFa)
                            If tip = "ULTIM" Then
                                myfa = fa_col.Find(Builders(Of oFa).Filter.And(fa_filt)).Sort(Builders(Of oFa).Sort.Descending("_id")).Limit(1).ToList
                            ElseIf an <> "" AndAlso luna <> "" AndAlso zile <> "" Then
                                Dim mydt As DateTime = Date.MinValue
                                DateTime.TryParseExact(an & "." & luna & "." & zile, "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeLocal, mydt)
                                If mydt > #1/1/2011# Then
                                    fa_filt.Add(Builders(Of oFa).Filter.Gte(Of DateTime)("recip_data", mydt.ToUniversalTime))
                                    fa_filt.Add(Builders(Of oFa).Filter.Lt(Of DateTime)("recip_data", (mydt.AddDays(1)).ToUniversalTime))
                                End If
                            ElseIf an <> "" AndAlso luna <> "" Then
                                Dim mydt As DateTime
                                ' Unlike D lines, year and month select the range from the first
                                ' of the month up to the first of the next month, with no UTC
                                ' conversion. For example, 2024 and 03 give [2024-03-01,
                                ' 2024-04-01). A month such as 13 fails to parse and adds no
                                ' filter.
                                If DateTime.TryParseExact(an & "." & luna & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, mydt) Then fa_filt.AddRange({Builders(Of oFa).Filter.Gte(Of DateTime)("recip_data", mydt), Builders(Of oFa).Filter.Lt(Of DateTime)("recip_data", mydt.AddMonths(1))})
                            ElseIf zile <> "" Then
                                fa_filt.Add(Builders(Of oFa).Filter.Gte(Of DateTime)("recip_data", Date.Today.AddDays(-Integer.Parse(zile)).ToUniversalTime))
                            End If
                            If tip <> "" AndAlso tip <> "ULTIM" Then
                                ' P and T are matched against the tip field. A positive number may
                                ' match either recip_id or fact_id as text, and any other value is
                                ' compared with fact_id only.
                                If tip = "P" OrElse tip = "T" Then
                                    fa_filt.Add(Builders(Of oFa).Filter.Eq(Of String)("tip", tip))
                                Else
                                    Dim recip_id As Long = 0
                                    Long.TryParse(tip, recip_id)
                                    If recip_id > 0 Then
                                        fa_filt.Add(Builders(Of oFa).Filter.Or(Builders(Of oFa).Filter.Eq(Of Long)("recip_id", recip_id), Builders(Of oFa).Filter.Eq(Of String)("fact_id", tip)))
                                    Else
                                        fa_filt.Add(Builders(Of oFa).Filter.Eq(Of String)("fact_id", tip))
                                    End If
                                End If
                            End If
                            If tip <> "ULTIM" Then myfa = fa_col.Find(Builders(Of oFa).Filter.And(fa_filt)).Sort(Builders(Of oFa).Sort.Descending("_id")).ToList
                            ' There is no per-tip de-duplication here, so every matching record
                            ' yields a line.
                            For Each myfatura As oFa In myfa
                                Dim sluna As String = "0001;01;01"
                                ' A fact_data after 2011 fills year, month and day. Otherwise the
                                ' placeholder 0001;01;01 is used.
                                If myfatura.fact_data > #1/1/2011# Then sluna = myfatura.fact_data.toRomanianTime.ToString("yyyy;MM;dd")
                                mask += "F;" & myfatura.cui & ";" & sluna & ";" & myfatura.fact_id & ";"
                                Dim moreinfo As String = ""
                                Dim secret As Boolean = flag.Contains("S")
                                ' Only stare_tip 20 allows files. X saves the XML, Z the ZIP, and
                                ' P renders a PDF from the stored XML. Y requests all three and
                                ' becomes "Y" when XZP all succeed.
                                If flag <> "N" AndAlso myfatura.stare_tip = 20 Then
                                    Try
                                        If flag.Contains("Y") Or flag.Contains("X") Then
                                            If myfatura.file_XML <> Object0 AndAlso fileiosave(myfatura.file_XML, mySet.iofolder & "\F_" & myfatura.recip_id & ".xml", secret, myfatura.cui) Then moreinfo += "X"
                                        End If
                                        If flag.Contains("Y") Or flag.Contains("Z") Then
                                            If myfatura.file_ZIP <> Object0 AndAlso fileiosave(myfatura.file_ZIP, mySet.iofolder & "\F_" & myfatura.recip_id & ".zip", secret, myfatura.cui) Then moreinfo += "Z"
                                        End If
                                        If flag.Contains("Y") Or flag.Contains("P") Then
                                            If myfatura.file_XML <> Object0 Then
                                                ' exml is built from the stored XML and given the
                                                ' record before buildFacturaPDF runs. Its ms member
                                                ' is what fileiosave writes.
                                                Dim ms As exml = New exml(myfatura.file_XML, db)
                                                ms.myFa = myfatura
                                                ms.buildFacturaPDF("")
                                                If fileiosave(ms.ms, mySet.iofolder & "\F_" & myfatura.recip_id & ".pdf", secret, myfatura.cui) Then moreinfo += "P"
                                            End If
                                        End If
                                        If flag.Contains("Y") AndAlso moreinfo = "XZP" Then moreinfo = "Y"
                                    Catch ex As Exception
                                    End Try
                                End If
                                If moreinfo = "" Then
                                    moreinfo = "N"
                                ElseIf secret Then
                                    moreinfo += "S"
                                End If
                                mask += moreinfo & ";" & myfatura.recip_id & ";" & myfatura.recip_data.toRomanianTime.ToString("yyyy-MM-dd") & ";"
                                ' The codes handled are fewer than in the D branch. Codes not
                                ' listed, such as 1 or 11, leave the status field empty.
                                Select Case myfatura.stare_tip
                                    Case 0, 2, 3, 4, 5
                                        mask += "PROCESARE"
                                    Case 10, 12, 13, 14, 22
                                        mask += Regex.Replace(myfatura.stare_text, "[;\r\n]", "")
                                    Case 20, 21
                                        mask += "OK"
                                End Select
                                mask += Environment.NewLine
                            Next
                            If myfa.Count = 0 Then mask += "F;" & ents & ";" & an & ";" & luna & ";" & zile & ";" & tip & ";N;0;0001-01-01;INEXISTENT" & Environment.NewLine
                        End If
                        ' In T lines the sixth field is optional and, when present, holds at least
                        ' one character that is not a semicolon.
                        Dim re3 As New System.Text.RegularExpressions.Regex("^T;(?:\d{2,13})?;(?:\d{4})?;(?:\d{2})?;(?:\d{2})?;(?:[^;]+)?;(?:[A-Z]+)$", RegexOptions.Singleline)
                        If re3.IsMatch(input(i)) Then
                            Dim splits() As String = input(i).Split(";"c)
                            ents = splits(1)
                            an = splits(2)
                            luna = splits(3)
                            zile = splits(4)
                            tip = splits(5)
                            flag = splits(6)
                            Dim tr_filt As New List(Of FilterDefinition(Of oTr))
                            If ents <> "" Then tr_filt.Add(Builders(Of oTr).Filter.Eq(Of Long)("cui", CLng(ents)))
                            Dim mytr As List(Of oTr)
                            If tip = "ULTIM" Then
                                mytr = tr_col.Find(Builders(Of oTr).Filter.And(tr_filt)).Sort(Builders(Of oTr).Sort.Descending("_id")).Limit(1).ToList
                            ElseIf an <> "" AndAlso luna <> "" AndAlso zile <> "" Then
                                Dim mydt As DateTime = Date.MinValue
                                DateTime.TryParseExact(an & "." & luna & "." & zile, "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AssumeLocal, mydt)
                                If mydt > #1/1/2011# Then
                                    tr_filt.Add(Builders(Of oTr).Filter.Gte(Of DateTime)("recip_data", mydt.ToUniversalTime))
                                    tr_filt.Add(Builders(Of oTr).Filter.Lt(Of DateTime)("recip_data", (mydt.AddDays(1)).ToUniversalTime))
                                End If
                            ElseIf an <> "" AndAlso luna <> "" Then
                                Dim mydt As DateTime
                                If DateTime.TryParseExact(an & "." & luna & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, mydt) Then tr_filt.AddRange({Builders(Of oTr).Filter.Gte(Of DateTime)("recip_data", mydt), Builders(Of oTr).Filter.Lt(Of DateTime)("recip_data", mydt.AddMonths(1))})
                            End If
                            ' A tip matches either recip_uit or tr_ref. The day-count filter is
                            ' chained to this test, so it is added only when no tip is given. With
                            ' year, month and day all filled and no tip, both the single-day
                            ' window and a last-N-days filter using the day number apply.
                            If tip <> "" AndAlso tip <> "ULTIM" Then
                                tr_filt.Add(Builders(Of oTr).Filter.Or(Builders(Of oTr).Filter.Eq(Of String)("recip_uit", tip), Builders(Of oTr).Filter.Eq(Of String)("tr_ref", tip)))
                            ElseIf zile <> "" Then
                                tr_filt.Add(Builders(Of oTr).Filter.Gte(Of DateTime)("recip_data", Date.Today.AddDays(-Integer.Parse(zile)).ToUniversalTime))
                            End If
                            If tip <> "ULTIM" Then mytr = tr_col.Find(Builders(Of oTr).Filter.And(tr_filt)).Sort(Builders(Of oTr).Sort.Descending("_id")).ToList
                            For Each mytransport As oTr In mytr

                                Dim sluna As String = "0001;01;01"
                                If mytransport.tr_data > #1/1/2011# Then sluna = mytransport.tr_data.toRomanianTime.ToString("yyyy;MM;dd")
                                ' T lines are keyed by recip_uit, and the eighth field carries
                                ' tr_ref instead of a numeric id.
                                mask += "T;" & mytransport.cui & ";" & sluna & ";" & mytransport.recip_uit & ";"
                                Dim moreinfo As String = ""
                                Dim secret As Boolean = flag.Contains("S")
                                ' X saves the XML, and P builds a PDF with buildTransportPDF. Y
                                ' requests both and becomes "Y" when XP both succeed. File names
                                ' use recip_uit, as in T_<recip_uit>.xml.
                                If flag <> "N" AndAlso mytransport.stare_tip = 20 Then
                                    Dim bucket = New MongoDB.Driver.GridFS.GridFSBucket(db)
                                    Try
                                        If flag.Contains("Y") Or flag.Contains("X") Then
                                            If mytransport.file_XML <> Object0 AndAlso fileiosave(mytransport.file_XML, mySet.iofolder & "\T_" & mytransport.recip_uit & ".xml", secret, mytransport.cui) Then moreinfo += "X"
                                        End If
                                        If flag.Contains("Y") Or flag.Contains("P") Then
                                            If mytransport.file_XML <> Object0 Then
                                                Dim ms As exml = New exml(mytransport.file_XML, db)
                                                ms.myTr = mytransport
                                                ms.buildTransportPDF("")
                                                If fileiosave(ms.ms, mySet.iofolder & "\T_" & mytransport.recip_uit & ".pdf", secret, mytransport.cui) Then moreinfo += "P"
                                            End If
                                        End If
                                        If flag.Contains("Y") AndAlso moreinfo = "XP" Then moreinfo = "Y"
                                    Catch ex As Exception
                                    End Try
                                End If
                                If moreinfo = "" Then
                                    moreinfo = "N"
                                ElseIf secret Then
                                    moreinfo += "S"
                                End If
                                mask += moreinfo & ";" & mytransport.tr_ref & ";" & mytransport.recip_data.toRomanianTime.ToString("yyyy-MM-dd") & ";"
                                Select Case mytransport.stare_tip
                                    Case 0, 1, 2, 3, 4, 5
                                        mask += "PROCESARE"
                                    Case 10, 12, 13, 14, 22
                                        mask += Regex.Replace(mytransport.stare_text, "[;\r\n]", "")
                                    Case 20, 21
                                        mask += "OK"
                                End Select
                                mask += Environment.NewLine
                            Next
                            If mytr.Count = 0 Then mask += "T;" & ents & ";" & an & ";" & luna & ";" & zile & ";" & tip & ";N;0;0001-01-01;INEXISTENT" & Environment.NewLine
                        End If
                        ' This pattern matches conversion requests: F or T in any case, then a
                        ' file name ending in .xml. The pattern is not anchored at the end, so
                        ' fields after the name are ignored.
                        Dim re4 As New System.Text.RegularExpressions.Regex("^(?:F|T);[^;]+\.xml", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                        If re4.IsMatch(input(i)) Then
                            Dim splits() As String = input(i).Split(";"c)
                            ' The request line is echoed first. "Y" and the PDF name follow on
                            ' success, or "N" and the exception message on failure.
                            mask += input(i) & ";"
                            ' The last three characters are replaced, so "doc.xml" becomes
                            ' "doc.pdf" and "A.XML" becomes "A.pdf".
                            Dim outfilename As String = splits(1).Substring(0, splits(1).Length - 3) & "pdf"
                            Dim myxml As New XmlDocument
                            Try
                                ' Both names are checked before any read or write, so a name such
                                ' as "..\x.xml" is answered with N and this IOException message.
                                If Not inIoFolder(splits(1)) OrElse Not inIoFolder(outfilename) Then Throw New IOException("File is outside the I/O folder")
                                myxml.Load(mySet.iofolder & "\" & splits(1))
                                Dim ex As exml = New exml(myxml, db)
                                If splits(0).ToUpperInvariant() = "F" Then ex.buildFacturaPDF(mySet.iofolder & "\" & outfilename)
                                If splits(0).ToUpperInvariant() = "T" Then ex.buildTransportPDF(mySet.iofolder & "\" & outfilename)
                                mask += "Y;" & outfilename & Environment.NewLine
                            Catch exc As Exception
                                mask += "N;" & Regex.Replace(exc.Message, "[;\r\n]", "") & Environment.NewLine
                            End Try
                        End If
                        ' An empty mask means no pattern matched, so the line is echoed with id 0,
                        ' the placeholder date and MALFORMAT.
                        If mask <> "" Then
                            myout &= mask
                        Else
                            myout &= input(i) & ";0;0001-01-01;MALFORMAT" & Environment.NewLine
                        End If
                        ' After a cancel, the partial reply is still written. Later files are
                        ' still read and deleted, but each stops after its first line while
                        ' cancellation stays pending.
                        If bgt.CancellationPending Then Exit For
                    Next
                    ' The reply keeps the input name after its two-letter prefix: "in123.txt"
                    ' becomes "out123.txt". An existing file with that name is overwritten.
                    File.WriteAllText(mySet.iofolder & "\out" & myfile.Name.Substring(2), myout)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a request-supplied name, joined to the I/O folder, still resolves
    ''' inside that folder.
    ''' </summary>
    Private Function inIoFolder(ByVal name As String) As Boolean
        ' The base gets exactly one trailing separator, so a sibling folder such as C:\io2 does
        ' not pass as having the prefix C:\io.
        Dim basedir As String = Path.GetFullPath(mySet.iofolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim full As String = Path.GetFullPath(mySet.iofolder & "\" & name)
        ' The comparison ignores case. With folder C:\io, "sub\a.xml" resolves to C:\io\sub\a.xml
        ' and passes, while "..\a.xml" resolves to C:\a.xml and fails.
        Return full.StartsWith(basedir, StringComparison.OrdinalIgnoreCase)
    End Function

End Class
