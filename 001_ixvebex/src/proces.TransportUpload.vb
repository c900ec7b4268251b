' Moves transport records in the "tr" collection through a series of states, with one background
' pass per state. State 2 records are checked for duplicates and validated against an XSD schema,
' state 3 records are uploaded, and state 4 records are polled for their processing result. Each
' pass takes at most limoauth records whose time_start has passed, saves each record with
' ReplaceOne once its new state is decided, and stops early when the background worker is
' cancelled. A failure either postpones a record by moving time_start forward while keeping its
' state, or moves it to state 12 or 14 with the reason in stare_text. The validation pass shares
' the xsdmsg field with ValidationEventHandler, which appends each schema message to it.
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports System.Xml.Schema
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Partial Public Class proces
    ''' <summary>
    ''' Moves each due state 2 record to state 3 when it passes, or to state 12 with the reason in
    ''' stare_text.
    ''' </summary>
    Private Sub bgt_trverificare()
        bgt.ReportProgress(0, New Object() {0, "Verificare transporturi"})
        Dim co = db.GetCollection(Of oTr)("tr")
        ' Only records whose time_start is at or before the current UTC time are taken, so
        ' postponed records wait for a later pass.
        Dim lst = co.Find(Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Lte(Function(f) f.time_start, Date.Now.ToUniversalTime), Builders(Of oTr).Filter.Eq(Function(f) f.stare_tip, 2))).Limit(limoauth).ToList
        Dim gridFS As New GridFSBucket(db)
        For Each p In lst
            Dim erm As String = ""
            If p.file_hash <> "" Then
                ' A duplicate is another record with the same hash that has already moved past
                ' this record's state, which for a state 2 record means any copy in state 3 or
                ' later, failed ones included.
                Dim pe = co.Find(Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Ne(Function(f) f._id, p._id), Builders(Of oTr).Filter.Eq(Function(f) f.file_hash, p.file_hash), Builders(Of oTr).Filter.Gt(Function(f) f.stare_tip, p.stare_tip))).FirstOrDefault
                If Not IsNothing(pe) Then
                    erm = "Un fișier identic există deja (" & pe.recip_data.toRomanianTime().ToString("yyyy-MM-dd") & ")"
                End If
            End If
            If erm = "" Then 'nu exista duplicat
                ' Records with ver of 0 or less skip schema validation and pass.
                If p.ver > 0 Then
                    Using str As New MemoryStream
                        gridFS.DownloadToStream(p.file_XML, str)
                        str.Position = 0
                        Dim settings As New XmlReaderSettings
                        ' The schema is chosen by version, so ver 2 loads schema2.xsd. When that
                        ' file is missing, no validation runs and the record passes.
                        Dim xsd As String = AppData & "dist\etransport\schema" & p.ver & ".xsd"
                        ' Cleared for each record because ValidationEventHandler only appends;
                        ' without this, messages from the previous record would fail this one.
                        xsdmsg = ""
                        If File.Exists(xsd) Then
                            settings.Schemas.Add(Nothing, xsd)
                            settings.ValidationType = ValidationType.Schema
                            settings.ValidationFlags = XmlSchemaValidationFlags.ProcessIdentityConstraints Or _
                                                       XmlSchemaValidationFlags.ReportValidationWarnings Or _
                                                       XmlSchemaValidationFlags.ProcessSchemaLocation Or _
                                                       XmlSchemaValidationFlags.ProcessInlineSchema
                            Dim doc2 As New XmlDocument()
                            ' Messages arrive through this handler while doc2.Load reads the
                            ' stream, so they are all in xsdmsg when the Using block ends.
                            AddHandler settings.ValidationEventHandler, AddressOf ValidationEventHandler
                            Try
                                Dim reader As XmlReader = XmlReader.Create(str, settings)
                                doc2.Load(reader)
                            Catch ex As Exception
                                ' Exceptions such as malformed XML are appended after any messages
                                ' already collected.
                                xsdmsg += ex.Message
                            End Try
                        End If
                    End Using
                    ' Any text fails the record, warnings included, because the handler starts
                    ' every message with a new line.
                    erm = xsdmsg
                End If
            End If
            If erm = "" Then
                p.stare_tip = 3
                p.stare_text = "Așteaptă transmiterea"
            Else
                p.stare_tip = 12
                p.stare_text = "Verificarea a eșuat: " & erm
            End If
            co.ReplaceOne(Builders(Of oTr).Filter.Eq(Function(f) f._id, p._id), p)
            If bgt.CancellationPending Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Holds the validation text for the record being checked; ValidationEventHandler writes it and
    ''' bgt_trverificare reads it.
    ''' </summary>
    Private xsdmsg As String
    Private Sub ValidationEventHandler(ByVal sender As Object, ByVal e As ValidationEventArgs)
        ' Messages that mention namespace are dropped and never fail a record.
        If Not e.Message.Contains("namespace") Then
            xsdmsg += Environment.NewLine
            Select Case e.Severity
                Case XmlSeverityType.Error
                    xsdmsg += "Error: "
                Case XmlSeverityType.Warning
                    xsdmsg += "Warning: "
            End Select
            xsdmsg &= "Line " & sender.LineNumber & " Column " & sender.LinePosition & ": " & e.Message
        End If
    End Sub
    ''' <summary>
    ''' Uploads the XML of each due state 3 record and, on acceptance, stores the upload index and
    ''' moves the record to state 4.
    ''' </summary>
    Private Sub bgt_trtransmite()
        bgt.ReportProgress(0, New Object() {0, "Transmitere transporturi"})
        Dim coU = db.GetCollection(Of oUp)("up")
        Dim co = db.GetCollection(Of oTr)("tr")
        Dim lst = co.Find(Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Lte(Function(f) f.time_start, Date.Now.ToUniversalTime), Builders(Of oTr).Filter.Eq(Function(f) f.stare_tip, 3))).Limit(limoauth).ToList
        For Each p In lst
            ' Read again for every record, so setting the "tv" document in "up" to state 21 stops
            ' the pass before the next upload.
            Dim u = coU.Find(Builders(Of oUp).Filter.Eq(Function(f) f._id, "tv")).FirstOrDefault
            If Not IsNothing(u) Then
                If u.stare_tip = 21 Then
                    Exit Sub
                End If
            End If
            ' When spike() returns True, the record is neither sent nor saved and stays due for
            ' the next pass.
            SetCurrentCertByCUI(p.cui)
            If Not spike() Then
                Dim raspuns As String = ""
                Dim gridFS As New GridFSBucket(db)
                Dim bytes() As Byte = {}
                bytes = gridFS.DownloadAsBytes(p.file_XML)
                ' For CUI 123, ver 2 posts to upload/ETRANSP/123/2, while ver 1 posts to
                ' upload/ETRANSP/123.
                Dim ac As New accesswebpage With {
                    .metoda = "POST",
                    .savecookies = False,
                    .url = etroot & "upload/ETRANSP/" & p.cui & If(p.ver > 1, "/" & p.ver, ""),
                    .contenttype = "application/xml;charset=UTF-8",
                    .bytearray = bytes
                }
                ' time_init keeps the time of the first attempt across retries, and bgt_trstare
                ' later passes it to addDelay.
                If p.time_init = Nothing Then
                    p.time_init = Date.Now
                End If
                If ac.go() Then
                    tts.Add("tu", p.time_init)
                Else
                    raspuns += ac.err
                End If
                ' raspuns collects either the connection error or this format error, and either
                ' one sends the record to the postponed branch at the end.
                If raspuns = "" AndAlso (Not ac.raspuns.StartsWith("{") Or Not ac.raspuns.EndsWith("}")) Then
                    raspuns += "Răspunsul nu este în format JSON: " & ac.raspuns
                End If
                If raspuns = "" Then
                    Dim oser = New System.Web.Script.Serialization.JavaScriptSerializer()
                    Dim vals = oser.Deserialize(Of Object)(ac.raspuns)
                    ' A reply without index_incarcare counts as an error even when it has no error
                    ' key; erx is then empty.
                    If vals.containskey("Errors") Or vals.containskey("error") Or Not vals.containskey("index_incarcare") Then
                        Dim erx = ""
                        If vals.containskey("Errors") AndAlso vals("Errors")(0).containskey("errorMessage") Then erx += " " & vals("Errors")(0)("errorMessage").ToString
                        If vals.containskey("error") Then erx += " " & vals("error").ToString
                        ' A missing access right is treated as temporary: the state stays 3 and
                        ' the upload is retried an hour later.
                        If erx.Contains("niciun CIF") Then
                            p.stare_text = "Transmitere amânată (ANAF nu a acordat încă drepturi de acces pentru certificatul dvs.)"
                            p.time_start = Date.Now.AddHours(1)
                        Else
                            ' Clearing time_start keeps the record out of every pass, and
                            ' time_stop is set 30 days ahead.
                            p.stare_tip = 14
                            p.time_start = Nothing
                            p.time_stop = Date.Now.AddDays(30)
                            p.stare_text = "Transmiterea a eșuat: " & erx
                        End If
                    Else
                        p.recip_id = Long.Parse(vals("index_incarcare"))
                        If vals.containskey("UIT") Then
                            p.recip_uit = vals("UIT")
                        End If
                        ' dateResponse arrives as yyyyMMddHHmm in the ROtime zone and is stored as
                        ' UTC.
                        p.recip_data = TimeZoneInfo.ConvertTime(Date.ParseExact(vals("dateResponse"), "yyyyMMddHHmm", System.Globalization.CultureInfo.InvariantCulture), ROtime, TimeZoneInfo.Utc)
                        p.stare_tip = 4
                        p.stare_text = "Așteaptă starea"
                        p.time_start = Date.Now.AddMinutes(1)
                        p.time_stop = Date.Now.AddDays(5)
                    End If
                Else
                    ' Connection or format problems keep state 3 and retry in five minutes, with
                    ' errfromjson extracting the message.
                    tts.Add("tu", False)
                    p.time_start = Date.Now.AddMinutes(5)
                    p.stare_text = "Transmitere amânată (" & errfromjson(raspuns) & ")"
                End If
                co.ReplaceOne(Builders(Of oTr).Filter.Eq(Function(f) f._id, p._id), p)
            End If
            If bgt.CancellationPending Then Exit Sub
        Next
    End Sub
    ''' <summary>
    ''' Polls the status of each due state 4 record by its upload index, then finishes it as state
    ''' 20 or 14 or postpones it.
    ''' </summary>
    Private Sub bgt_trstare()
        bgt.ReportProgress(0, New Object() {0, "Stare transporturi"})
        Dim co = db.GetCollection(Of oTr)("tr")
        Dim lst = co.Find(Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Lte(Function(f) f.time_start, Date.Now.ToUniversalTime), Builders(Of oTr).Filter.Eq(Function(f) f.stare_tip, 4))).Limit(limoauth).ToList
        If lst.Count > 0 Then
            Dim coc = db.GetCollection(Of oCf)("cf")
            Dim dctr As New Dictionary(Of Long, oCf)
            ' Loaded once per pass and keyed by _id, so each record's CUI can be looked up when
            ' deciding whether to print.
            Dim lstc = coc.Find(Builders(Of oCf).Filter.Eq(Function(f) f.prts, "TRANSPORTURI")).ToList
            For Each p In lstc
                dctr.Add(p._id, p)
            Next
            For Each p In lst
                SetCurrentCertByCUI(p.cui)
                If Not spike() Then
                    Dim raspuns As String = ""
                    Dim ac As New accesswebpage With {
                        .metoda = "GET",
                        .savecookies = False,
                        .url = etroot & "stareMesaj/" & p.recip_id
                    }
                    If p.time_init = Nothing Then
                        p.time_init = Date.Now
                    End If
                    If Not ac.go() Then
                        raspuns += ac.err
                    End If
                    If raspuns = "" AndAlso (Not ac.raspuns.StartsWith("{") Or Not ac.raspuns.EndsWith("}")) Then
                        raspuns += "Răspunsul nu este în format JSON: " & ac.raspuns
                    End If
                    If raspuns = "" Then
                        Dim oser = New System.Web.Script.Serialization.JavaScriptSerializer()
                        Dim vals = oser.Deserialize(Of Object)(ac.raspuns)
                        ' "error" is handled after "Errors", so when both are present its message
                        ' is the one left in stare_text.
                        If vals.containskey("Errors") Or vals.containskey("error") Then
                            ' When Errors has no errorMessage and there is no error key, the
                            ' record keeps its state and time_start and is polled again on the
                            ' next pass.
                            If vals.containskey("Errors") AndAlso vals("Errors")(0).containskey("errorMessage") Then
                                ' A message containing "facut deja" postpones the poll to midnight
                                ' of the next day and keeps state 4.
                                If vals("Errors")(0)("errorMessage").ToString.Contains("facut deja") Then
                                    p.time_start = Date.Today.AddDays(1)
                                    p.stare_text = "Așteptare stare amânată (" & vals("Errors")(0)("errorMessage").ToString & ")"
                                Else
                                    p.stare_tip = 14
                                    p.time_start = Nothing
                                    p.time_stop = Date.Now.AddDays(30)
                                    p.stare_text = "Obținerea stării a eșuat: " & vals("Errors")(0)("errorMessage").ToString
                                End If
                            End If
                            If vals.containskey("error") Then
                                p.stare_tip = 14
                                p.time_start = Nothing
                                p.time_stop = Date.Now.AddDays(30)
                                p.stare_text = "Obținerea stării a eșuat: " & vals("error").ToString
                            End If
                        Else
                            ' A reply without a stare key leaves the record unchanged apart from
                            ' time_init.
                            If vals.containskey("stare") Then
                                Dim stare As String = vals("stare").ToString

                                Select Case stare
                                    Case "ok"
                                        ' State 20 is final: both times are cleared so no pass
                                        ' selects the record again, it is exported when autoexpf
                                        ' is set, and it is printed only when the CUI's
                                        ' configuration lists TRANSPORTURI.
                                        p.stare_tip = 20
                                        p.stare_text = "Răspuns OK"
                                        p.time_start = Nothing
                                        p.time_stop = Nothing
                                        If mySet.autoexpf Then
                                            export_tr(p, Nothing, "")
                                        End If
                                        If dctr.ContainsKey(p.cui) Then
                                            If dctr(p.cui).prts.Contains("TRANSPORTURI") Then
                                                print_transport(p)
                                            End If
                                        End If
                                    Case "in prelucrare"
                                        p.stare_text = "În prelucrare, așteaptă starea"
                                        ' The record stays in state 4, and addDelay computes the
                                        ' next poll time from time_init.
                                        p.time_start = addDelay(p.time_init, 1)
                                    Case Else
                                        p.stare_tip = 14
                                        p.stare_text = "Obținerea stării a eșuat: " & stare
                                        p.time_start = Nothing
                                        p.time_stop = Date.Now.AddDays(30)
                                End Select
                            End If
                        End If
                    Else
                        tts.Add("ts", False)
                        p.time_start = addDelay(p.time_init, 1)
                        p.stare_text = "Așteptare stare amânată (" & errfromjson(raspuns) & ")"
                    End If
                    ' Only final outcomes record time_init under "ts"; a postponement adds nothing
                    ' here, and a failed call has already added False.
                    If p.stare_tip = 20 Or p.stare_tip = 14 Then
                        tts.Add("ts", p.time_init)
                    End If
                    co.ReplaceOne(Builders(Of oTr).Filter.Eq(Function(f) f._id, p._id), p)
                End If
                If bgt.CancellationPending Then Exit Sub
            Next
        End If
    End Sub
End Class
