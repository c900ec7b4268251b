' Takes up to 100 records from collection "de" whose stare_tip is 2 and whose time_start has
' passed, checks each one, and writes each back with a new state. The checks run in order for each
' record: a duplicate file hash, then either a day-range check of an A4200 PDF or validation of
' the XML by an external Java jar with cross-checks against earlier D100/D710/D300 records, then a
' duplicate-initial check and a month-not-in-future check. All checks share the string eroare. The
' first stage that sets it skips most later stages, and its final value decides whether the record
' is prepared, postponed or failed. Progress and cancellation go through bgt.
Imports IO = System.IO
Imports Xml = System.Xml
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Threading
Imports MimeKit
Imports MongoDB.Driver.GridFS
Imports System.Globalization
Imports System.Xml
Imports System.IO

Partial Public Class proces

    ''' <summary>
    ''' Handles one batch. Postponed records keep stare_tip 2 and only get a later time_start, so a
    ''' later call picks them up again once that time passes.
    ''' </summary>
    Private Sub bgt_verificare()
        bgt.ReportProgress(0, New Object() {0, "Verificare declarații"})

        Dim clD As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")

        ' The filter compares time_start with the current time in UTC. Limit(100) caps the batch,
        ' and any remaining due records wait for the next call.
        Dim lD As List(Of oDe) = clD.Find(Builders(Of oDe).Filter.And(
          Builders(Of oDe).Filter.Lte(Function(x) x.time_start, Date.Now.ToUniversalTime),
          Builders(Of oDe).Filter.Eq(Function(x) x.stare_tip, 2)
        )).Limit(100).ToList

        Dim clEt As IMongoCollection(Of oEt) = db.GetCollection(Of oEt)("et")
        Dim k As Integer = 0


        For Each oD As oDe In lD
            ' Each record gets its own temp folder named by its _id, and f is the base file name
            ' tip_cui_luna used for the downloaded XML and the report PDF.
            Dim dir As String = AppData & "temp\" & oD._id.ToString & "\"
            Dim f As String = oD.tip & "_" & oD.cui & "_" & oD.luna
            Dim eroare As String = ""

            ' The hash check runs only when file_hash is non-empty.
            If oD.file_hash <> "" Then
                ' A match is another record with the same hash whose stare_tip is greater than
                ' this one's. Since this one is 2, any record already past that state blocks it,
                ' and the message shows that record's recip_data date.
                Dim oD_ As oDe = clD.Find(Builders(Of oDe).Filter.And(
                  Builders(Of oDe).Filter.Ne(Function(x) x._id, oD._id),
                  Builders(Of oDe).Filter.Eq(Function(x) x.file_hash, oD.file_hash),
                  Builders(Of oDe).Filter.Gt(Function(x) x.stare_tip, oD.stare_tip)
                )).FirstOrDefault

                If Not IsNothing(oD_) Then
                    eroare = "Un fișier identic există deja (" & oD_.recip_data.toRomanianTime.ToString("yyyy-MM-dd") & ")"
                End If
            End If
            ' Every check below needs a free folder and the GridFS bucket, so all of them are
            ' skipped once a duplicate hash has set eroare.
            If eroare = "" Then
                'pregatim folderul necesar
                folder_clear(dir, Date.MinValue)
                Dim gf As New GridFSBucket(db)

                'proceseaza declaratia
                If oD.tip = "A4200" AndAlso oD.file_PDF <> Object0 Then
                    ' luna has the form yyyy.MM, so appending ".01" yields the first day of the
                    ' declared month.
                    Dim dataLuna As Date = Date.ParseExact(oD.luna & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
                    ' The allowed window is the month before luna. For luna month 05, lda falls in
                    ' month 04, minP is day 1 of month 04 (inclusive) and maxP is day 1 of month
                    ' 05 (exclusive).
                    Dim lda As Date = dataLuna.AddMonths(-1)
                    Dim ndnl As Integer = 0
                    Dim atsl As Integer = 0
                    Dim minP As New Date(lda.Year, lda.Month, 1)
                    Dim maxP As Date = minP.AddMonths(1)

                    Dim pdfByte() As Byte = gf.DownloadAsBytes(oD.file_PDF)
                    Try
                        Dim pdfr As New PdfReader(pdfByte)
                        Dim fields As IDictionary(Of String, AcroFields.Item) = pdfr.AcroFields.Fields
                        ' Every AcroForm field whose name starts with "dataZ" is read as a
                        ' timestamp in the form dd.MM.yyyy HH:mm:ss. atsl counts all such fields
                        ' and ndnl counts those outside the window.
                        For Each fn As String In fields.Keys
                            If fn.StartsWith("dataZ") Then
                                Dim idz As Date = Date.ParseExact(pdfr.AcroFields.GetField(fn), "dd.MM.yyyy HH:mm:ss", Nothing)
                                atsl += 1
                                If idz < minP Or idz >= maxP Then ndnl += 1
                            End If
                        Next
                        pdfr.Close()
                        ' For example, 2 out-of-window fields among 30 give "2 / 30 zile înafara
                        ' lunii" followed by the month.
                        If ndnl > 0 Then eroare = ndnl & " / " & atsl & " zile înafara lunii " & lda.ToString("yyyy.MM")
                    Catch ex As Exception
                        ' A field that fails to parse, or a PDF that cannot be read, makes the
                        ' exception message the error, so the record fails.
                        eroare = ex.Message
                    End Try
                ElseIf File.Exists(AppData & "dist\lib\" & oD.tip & "Validator.jar") AndAlso oD.file_XML <> Object0 AndAlso Not dukex.Contains(oD.tip) AndAlso oD.tip <> "D406" Then
                    Dim REname As String = dir & f & ".vtva.pdf"

                    ' FileMode.CreateNew throws if the XML is already in the folder. This call
                    ' sits outside the Try below, so that exception is not turned into eroare.
                    Using fs As New FileStream(dir & f & ".xml", FileMode.CreateNew, FileAccess.Write)
                        gf.DownloadToStream(oD.file_XML, fs)
                        fs.Close()
                    End Using
                    Try
                        'verificam XML-ul
                        Dim ldir As String = dir.Replace("\", "/")
                        Dim pInfo As ProcessStartInfo = New ProcessStartInfo("java")
                        ' The jar is called with -v, the type, the XML path and the result path
                        ' r.txt. Backslashes become forward slashes, and each path is quoted so
                        ' spaces survive.
                        pInfo.Arguments = "-jar " & """" & (AppData & "dist\DUKIntegrator.jar").Replace("\", "/") & """ -v " & oD.tip & " " & """" & ldir & f & ".xml" & """ " & """" & ldir & "r.txt" & """"
                        pInfo.WindowStyle = ProcessWindowStyle.Hidden

                        Dim pr As Process = Process.Start(pInfo)
                        ' The jar gets 10 seconds to produce r.txt, or one minute for D394. The
                        ' loop polls every 100 ms until the file appears or the deadline passes.
                        Dim rt As Date = Date.Now.AddSeconds(10)
                        If oD.tip = "D394" Then rt = Date.Now.AddMinutes(1)
                        While Not File.Exists(dir & "r.txt") AndAlso Date.Now < rt
                            Threading.Thread.Sleep(100)
                        End While
                        If File.Exists(dir & "r.txt") Then
                            ' r.txt can exist before its content is complete or while it is
                            ' locked. Read failures are swallowed, and text starting with "F" is
                            ' treated as no result yet, so reading repeats every 100 ms until
                            ' there is other text or the deadline passes.
                            Do
                                Try
                                    eroare = File.ReadAllText(dir & "r.txt")
                                Catch ex As Exception
                                End Try
                                If eroare.StartsWith("F") Then eroare = ""
                                If eroare = "" Then Thread.Sleep(100)
                            Loop While eroare = "" And Date.Now <= rt
                            ' These two phrases in the report count as a pass and are turned into
                            ' "ok", then into an empty error below.
                            If eroare.Contains("continut nepermis (spatii)") Or eroare.Contains("urmeaza sa fie prelucrat") Then eroare = "ok"
                        End If
                        ' procstop runs after reading, whether or not a result arrived.
                        procstop(pr)
                        ' An empty result after the wait becomes an explicit failure, so a silent
                        ' timeout never counts as a pass.
                        If eroare = "" Then eroare = "fără rezultat de la DUKIntegrator"
                        If eroare = "ok" Then
                            eroare = ""
                        End If
                        ' These cross-checks run even when the jar reported an error. They append
                        ' their warnings with &=, and any appended text makes eroare non-empty, so
                        ' the record ends in the failed branch. Exceptions inside each check are
                        ' swallowed, which skips only that check.
                        If oD.tip = "D101" Or oD.tip = "D101G" Then
                            Try
                                Dim msx As New IO.MemoryStream
                                gf.DownloadToStream(oD.file_XML, msx)
                                Dim rms As New Xml.XmlDocument
                                msx.Position = 0
                                rms.Load(msx)
                                msx.Close()

                                Dim xr49 As Long = 0
                                Dim xd As Integer = 0
                                Dim nXL As Xml.XmlNode = rms.DocumentElement
                                ' d_grup is read only for D101. For D101G, or when d_grup is
                                ' missing or 0, xd stays 0 and the P49 comparison runs.
                                If oD.tip = "D101" AndAlso Not IsNothing(nXL.Attributes("d_grup")) Then
                                    xd = Integer.Parse(nXL.Attributes("d_grup").Value, Globalization.CultureInfo.InvariantCulture)
                                End If
                                If xd = 0 Then
                                    If Not IsNothing(nXL.Attributes("P49")) Then
                                        xr49 = Long.Parse(nXL.Attributes("P49").Value, Globalization.CultureInfo.InvariantCulture)
                                    End If
                                    Dim xd100 As Long = 0
                                    Dim d100i As New Dictionary(Of String, Long)
                                    ' luna.Substring(0, 5) keeps "yyyy." and adding "01" gives
                                    ' January of the same year. For luna yyyy.07 the query covers
                                    ' yyyy.01 through yyyy.07, limited to D100/D710 records of the
                                    ' same cui with stare_tip 20 or 21.
                                    Dim lD100 As List(Of oDe) = clD.Find(Builders(Of oDe).Filter.And(
                                        Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                                        Builders(Of oDe).Filter.In(Function(x) x.tip, New List(Of String) From {"D100", "D710"}),
                                        Builders(Of oDe).Filter.Gte(Function(x) x.luna, oD.luna.Substring(0, 5) & "01"),
                                        Builders(Of oDe).Filter.Lte(Function(x) x.luna, oD.luna),
                                        Builders(Of oDe).Filter.In(Function(x) x.stare_tip, New List(Of Integer) From {20, 21})
                                    )).Sort(Builders(Of oDe).Sort.Descending(Function(x) x.luna).Descending(Function(x) x.recip_id)).ToList
                                    ' Results are sorted by luna and then recip_id, both
                                    ' descending. Keying by luna_oblig keeps only the first
                                    ' payment seen for each month and obligation, which is the one
                                    ' with the highest recip_id, so repeated filings for one month
                                    ' are not summed twice.
                                    For Each od100 As oDe In lD100
                                        For Each xp As oPlata In od100.plati
                                            Dim xlk As String = od100.luna & "_" & xp.oblig
                                            ' Obligation codes are compared as strings, so any
                                            ' code that sorts between "100" and "108" is included.
                                            If xp.oblig >= "100" AndAlso xp.oblig <= "108" AndAlso Not d100i.ContainsKey(xlk) Then d100i.Add(xlk, Convert.ToInt64(xp.val))
                                        Next
                                    Next
                                    For Each kv In d100i
                                        xd100 += kv.Value
                                    Next
                                    ' An exact integer match is required. For example, P49 1500
                                    ' against D100 sums of 700 and 750 (total 1450) appends the
                                    ' warning.
                                    If xr49 <> xd100 Then
                                        eroare &= "Atenționare: Valoarea impozitului pe profit declarată în " & oD.tip & " este diferită de suma impozitelor pe profit declarate în D100 în cursul anului: " & oD.tip & "_R49 (" & CType(xr49, String) & ") ≠ ∑ D100 (" & CType(xd100, String) & ") "
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        If oD.tip = "D205" Then
                            Try
                                Dim msx As New IO.MemoryStream
                                gf.DownloadToStream(oD.file_XML, msx)
                                Dim rms As New Xml.XmlDocument
                                msx.Position = 0
                                rms.Load(msx)
                                msx.Close()

                                ' d205c maps each D100 obligation code to the D205 tip_venit code
                                ' that corresponds to it in the comparison and in the message.
                                Dim d205c As New Dictionary(Of String, String)
                                d205c.Add("604", "08")
                                d205c.Add("605", "09")
                                d205c.Add("606", "11")
                                d205c.Add("608", "12")
                                d205c.Add("621", "18")
                                d205c.Add("690", "16")

                                ' Both the D205 totals and the D100 totals start at 0 for every
                                ' mapped code. The D100 set is a clone, so adding to it leaves
                                ' d205is untouched.
                                Dim d205is As New Dictionary(Of String, Long)
                                d205is.Add("604", 0)
                                d205is.Add("605", 0)
                                d205is.Add("606", 0)
                                d205is.Add("608", 0)
                                d205is.Add("621", 0)
                                d205is.Add("690", 0)
                                Dim d205i100s As Dictionary(Of String, Long) = DeepClone(d205is)

                                Dim xll = rms.GetElementsByTagName("sect_II")
                                ' For each sect_II element whose tip_venit matches a mapped code,
                                ' Timp overwrites the total for that code. When several elements
                                ' share a code, the last one wins instead of being summed.
                                For Each xl In xll
                                    Dim xt = xl.Attributes("tip_venit").Value
                                    For Each kv In d205c
                                        If kv.Value = xt Then
                                            d205is(kv.Key) = Long.Parse(xl.Attributes("Timp").Value, Globalization.CultureInfo.InvariantCulture)

                                        End If
                                    Next
                                Next
                                Dim d205i100 As New Dictionary(Of String, Long)
                                Dim lD100 As List(Of oDe) = clD.Find(Builders(Of oDe).Filter.And(
                                        Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                                        Builders(Of oDe).Filter.In(Function(x) x.tip, New List(Of String) From {"D100", "D710"}),
                                        Builders(Of oDe).Filter.Gte(Function(x) x.luna, oD.luna.Substring(0, 5) & "01"),
                                        Builders(Of oDe).Filter.Lte(Function(x) x.luna, oD.luna),
                                        Builders(Of oDe).Filter.In(Function(x) x.stare_tip, New List(Of Integer) From {20, 21})
                                    )).Sort(Builders(Of oDe).Sort.Descending(Function(x) x.luna).Descending(Function(x) x.recip_id)).ToList

                                ' The same year-to-date D100/D710 query and the same
                                ' first-per-month-and-obligation rule as the D101 check apply,
                                ' here limited to the six mapped codes.
                                For Each od100 As oDe In lD100
                                    For Each xp As oPlata In od100.plati
                                        Dim xlk As String = od100.luna & "_" & xp.oblig
                                        If d205is.ContainsKey(xp.oblig) AndAlso Not d205i100.ContainsKey(xlk) Then d205i100.Add(xlk, Convert.ToInt64(xp.val))
                                    Next
                                Next
                                ' Keys have the form luna_oblig, and the part after "_" selects
                                ' which total gets the payment.
                                For Each kv In d205i100
                                    Dim dsp() As String = kv.Key.Split("_"c)
                                    d205i100s(dsp(1)) += kv.Value
                                Next
                                ' Each code is compared separately, and each mismatch appends its
                                ' own warning.
                                For Each kv In d205is
                                    If kv.Value <> d205i100s(kv.Key) Then
                                        eroare &= "Atenționare: Valoarea impozitului declarat în D205 este diferită de suma impozitelor declarate în D100 în cursul anului: D205-" & d205c(kv.Key) & " (" & CType(kv.Value, String) & ") ≠ ∑ D100-" & kv.Key & " (" & CType(d205i100s(kv.Key), String) & ") "
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                        End If
                        'D300 verificare sold TVA
                        If oD.tip = "D300" Then
                            Try
                                Dim msx As New IO.MemoryStream
                                gf.DownloadToStream(oD.file_XML, msx)
                                Dim rms As New Xml.XmlDocument
                                msx.Position = 0
                                rms.Load(msx)
                                msx.Close()

                                Dim xv42 As Long = 0
                                Dim xv4243 As Long = 0
                                ' The rows in ta are summed for the current declaration and, when
                                ' needed, for the earlier months below.
                                Dim ta() As String = {"R17_1", "R26_1", "R27_1"}
                                Dim nXL As Xml.XmlNode = rms.DocumentElement
                                ' R38_2 may hold decimals, so it is parsed as Decimal and rounded
                                ' to a whole number before the comparison.
                                If Not IsNothing(nXL.Attributes("R38_2")) Then
                                    xv42 = Math.Round(Decimal.Parse(nXL.Attributes("R38_2").Value, Globalization.CultureInfo.InvariantCulture))
                                End If
                                For Each tx As String In ta
                                    If Not IsNothing(nXL.Attributes(tx)) Then
                                        xv4243 += Math.Round(Long.Parse(nXL.Attributes(tx).Value, Globalization.CultureInfo.InvariantCulture))
                                    End If
                                Next
                                ' This finds the latest earlier D300 of the same cui with
                                ' stare_tip 20 or 21, from which the carried-forward value is
                                ' read.
                                Dim oD_ As oDe = clD.Find(Builders(Of oDe).Filter.And(
                                  Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                                  Builders(Of oDe).Filter.Eq(Function(x) x.tip, oD.tip),
                                  Builders(Of oDe).Filter.Lt(Function(x) x.luna, oD.luna),
                                  Builders(Of oDe).Filter.In(Function(x) x.stare_tip, New List(Of Integer) From {20, 21})
                                )).Sort(Builders(Of oDe).Sort.Descending(Function(x) x.luna)).FirstOrDefault

                                If Not IsNothing(oD_) AndAlso oD_.file_XML <> Object0 Then 'daca am gasit D300 precedent
                                    'Luam TVA-ul de plata al ultimei luni precedente
                                    msx = New IO.MemoryStream
                                    gf.DownloadToStream(oD_.file_XML, msx)
                                    msx.Position = 0
                                    rms.Load(msx)
                                    msx.Close()
                                    Dim xv46 As Long = 0
                                    nXL = rms.DocumentElement
                                    If Not IsNothing(nXL.Attributes("R42_2")) Then
                                        xv46 = Math.Round(Decimal.Parse(nXL.Attributes("R42_2").Value, Globalization.CultureInfo.InvariantCulture))
                                    End If
                                    ' When solicit_ramb is "D", the expected carried value becomes
                                    ' 0. This attribute is read without a null check, so if it is
                                    ' missing the exception skips the whole D300 check.
                                    If nXL.Attributes("solicit_ramb").Value = "D" Then xv46 = 0

                                    If xv42 <> xv46 Then
                                        eroare &= "Atenționare: Soldul sumei negative de TVA declarată ca reportată din ultima lună este diferită de valoarea declarată în ultima lună în D300: R42-" & oD.luna & " (" & CType(xv42, String) & ") ≠ R46-" & oD_.luna & " (" & CType(xv46, String) & ") "
                                    End If
                                End If
                                ' The lookback runs only when the current sums are zero.
                                ' AddMonths(-5) together with luna strictly below the current
                                ' month gives five earlier months plus the current one, for
                                ' example yyyy.02 through yyyy.06 for luna yyyy.07.
                                If xv4243 = 0 Then
                                    Dim rd As Date = Date.ParseExact(oD.luna & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
                                    rd = rd.AddMonths(-5)
                                    Dim rds As String = rd.ToString("yyyy.MM")
                                    Dim lD300 As List(Of oDe) = clD.Find(Builders(Of oDe).Filter.And(
                                    Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                                    Builders(Of oDe).Filter.Eq(Function(x) x.tip, oD.tip),
                                    Builders(Of oDe).Filter.Lt(Function(x) x.luna, oD.luna),
                                    Builders(Of oDe).Filter.Gte(Function(x) x.luna, rds),
                                    Builders(Of oDe).Filter.In(Function(x) x.stare_tip, New List(Of Integer) From {20, 21})
                                )).Sort(Builders(Of oDe).Sort.Descending(Function(x) x.luna)).ToList
                                    ' The warning is possible only if at least one earlier record
                                    ' was found. With none, the zero sum alone does not trigger
                                    ' it.
                                    If lD300.Count > 0 Then
                                        For Each xD As oDe In lD300
                                            If xD.file_XML <> Object0 Then
                                                msx = New IO.MemoryStream
                                                gf.DownloadToStream(xD.file_XML, msx)
                                                msx.Position = 0
                                                rms.Load(msx)
                                                msx.Close()
                                                nXL = rms.DocumentElement
                                                For Each tx As String In ta
                                                    If Not IsNothing(nXL.Attributes(tx)) Then
                                                        xv4243 += Math.Round(Long.Parse(nXL.Attributes(tx).Value, Globalization.CultureInfo.InvariantCulture))
                                                    End If
                                                Next
                                            End If
                                        Next
                                        If xv4243 = 0 Then
                                            eroare &= "Atenționare: Nu au fost evidențiate achiziții sau vânzări în ultimele 6 luni și se va anula din oficiu înregistarea în scopuri de TVA: ∑ R19, R30, R31 (" & rds & "-" & oD.luna & ") = 0 "
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        End If

                        ' The D390/D394 report runs only if nothing so far, warnings included, has
                        ' set eroare, and only if the verif394 setting is on.
                        If eroare = "" AndAlso mySet.verif394 AndAlso ({"D390", "D394"}.Contains(oD.tip)) Then
                            'verificarea D390/394
                            Dim ms As New IO.MemoryStream
                            gf.DownloadToStream(oD.file_XML, ms)
                            Dim xdr As New Xml.XmlDocument
                            ms.Position = 0
                            xdr.Load(ms)
                            ms.Close()

                            ' Any previous report file is deleted from GridFS. The field is then
                            ' reset to a new default ObjectId so the record no longer points at
                            ' the deleted file.
                            If oD.file_vtva <> Object0 Then
                                'daca exista un VTVA-PDF il stergem pentru ca vom genera altul
                                gf.Delete(oD.file_vtva)
                                oD.file_vtva = New ObjectId
                            End If
                            ' vtva_xml returns the error text. Whatever file exists at REname
                            ' after the call is uploaded as the new report, even when an error was
                            ' returned.
                            eroare = vtva_xml(xdr, oD, REname)
                            If File.Exists(REname) Then
                                Using fs As New FileStream(REname, FileMode.Open, FileAccess.Read)
                                    oD.file_vtva = gf.UploadFromStream(oD._id.ToString & "_vtva.pdf", fs)
                                    fs.Close()
                                End Using
                            End If
                            ' The mail is queued only for a clean report, only when vtvaeml is on,
                            ' and only when the cf record for this cui has a non-empty email. It
                            ' goes into collection "et" as a document with the report's GridFS id
                            ' attached.
                            If eroare = "" AndAlso mySet.vtvaeml Then
                                'trimitem eml catre clientul acelei declaratii daca raportul de verificare e curat
                                Dim cem As String = ""
                                Dim firm As oCf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Function(x) x._id, oD.cui)).FirstOrDefault
                                If Not IsNothing(firm) Then cem = firm.email

                                If cem <> "" Then
                                    Dim et As New oEt
                                    et._id = ObjectId.GenerateNewId
                                    et.dest = firm.email
                                    et.firma = firm.firma
                                    et.cui = firm._id
                                    et.tip = "Verificare " & oD.tip
                                    et.mesaj = "Bună ziua," & Environment.NewLine & "Atașat găsiți raportul de verificare al declarației " & oD.tip & "."
                                    et.usn = myUsername
                                    et.attas.Add(New oAtt With {._id = oD.file_vtva, .file = filepath_de(oD, mySet, "-") & "_Verificare.pdf"})
                                    clEt.InsertOne(et)
                                End If

                            End If


                        End If
                    Catch ex As Exception
                        ' Any failure in the Java stage, including a failed Process.Start, becomes
                        ' the error. The OS message for a missing executable is turned into a note
                        ' that Java must be installed.
                        eroare = ex.Message
                        If eroare = "The system cannot find the file specified" Then eroare = "Trebuie instalat Java"
                    End Try
                End If
            End If
            ' The duplicate-initial check applies only to A4200 and D100, and only when everything
            ' above passed. Candidates are other records of the same cui and type with a PDF, with
            ' stare_tip above 2 and not 22.
            If eroare = "" AndAlso {"A4200", "D100"}.Contains(oD.tip) Then
                'verificam duplicat
                Dim oDu As oDe = Nothing
                Select Case oD.tip
                    Case "A4200"
                        ' An A4200 counts as a duplicate when another record shares its amef
                        ' value.
                        oDu = clD.Find(Builders(Of oDe).Filter.And(
                            Builders(Of oDe).Filter.Ne(Function(x) x.file_PDF, New ObjectId),
                            Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                            Builders(Of oDe).Filter.Eq(Function(x) x.tip, oD.tip),
                            Builders(Of oDe).Filter.Eq(Function(x) x.amef, oD.amef),
                            Builders(Of oDe).Filter.Ne(Function(x) x._id, oD._id),
                            Builders(Of oDe).Filter.Gt(Function(x) x.stare_tip, 2),
                            Builders(Of oDe).Filter.Ne(Function(x) x.stare_tip, 22)
                            )).FirstOrDefault
                    Case "D100"
                        Dim oblig As New List(Of String)
                        For Each op In oD.plati
                            oblig.Add(op.oblig)
                        Next
                        Dim oDL As List(Of oDe) = clD.Find(Builders(Of oDe).Filter.And(
                            Builders(Of oDe).Filter.Ne(Function(x) x.file_PDF, New ObjectId),
                            Builders(Of oDe).Filter.Eq(Function(x) x.cui, oD.cui),
                            Builders(Of oDe).Filter.Eq(Function(x) x.tip, oD.tip),
                            Builders(Of oDe).Filter.Eq(Function(x) x.luna, oD.luna),
                            Builders(Of oDe).Filter.Ne(Function(x) x._id, oD._id),
                            Builders(Of oDe).Filter.Gt(Function(x) x.stare_tip, 2),
                            Builders(Of oDe).Filter.Ne(Function(x) x.stare_tip, 22)
                            )).ToList
                        For Each od1 As oDe In oDL
                            For Each opx In od1.plati
                                If oblig.Contains(opx.oblig) Then
                                    oDu = od1
                                    eroare = " cu obligația " & opx.oblig
                                    Exit For
                                End If
                            Next
                            If Not IsNothing(oDu) Then Exit For
                        Next
                End Select
                If Not IsNothing(oDu) Then
                    eroare = "există deja o declarație inițială (cui/tip/" & If(oD.tip = "A4200", "nui/z", "luna") & ")" & eroare
                End If
            End If
            If eroare = "" Then
                'verificari suplimentare pentru unele tipuri
                Select Case oD.tip
                    ' luna strings are zero-padded as yyyy.MM, so comparing them as text follows
                    ' calendar order. A4200 and F1129 may use the current month, while the types
                    ' below must use an earlier month.
                    Case "A4200", "F1129" 'luna trebuie sa fie cel mult egala cea actuala.
                        If oD.luna > Date.Today.ToString("yyyy.MM") Then eroare = "luna este în viitor"
                    Case "D100", "D300", "D301", "D390", "D394", "D398", "D710", "D112"
                        'luna trebuie sa fie mai mica decat cea actuala.
                        If oD.luna >= Date.Today.ToString("yyyy.MM") Then eroare = "luna este în viitor"
                End Select
            End If
            ' A clean record is passed to decl_pregatire. An error starting with "!" only
            ' postpones it for 10 minutes with stare_tip unchanged. Any other error sets stare_tip
            ' 12, clears time_start and sets time_stop 30 days ahead.
            If eroare = "" Then
                'este OK
                decl_pregatire(oD)
            ElseIf eroare.StartsWith("!") Then
                'amanam operatiunea cu 10 minute
                oD.time_start = Date.Now.AddMinutes(10)
                oD.stare_text = "Verificare amânată (" & eroare & ")"
            Else
                oD.time_start = Nothing
                oD.time_stop = Date.Now.AddDays(30)
                oD.stare_tip = 12
                oD.stare_text = "Verificarea a eșuat: " & eroare
            End If
            ' The whole record is written back, which also saves any change to file_vtva made
            ' above.
            clD.ReplaceOne(Builders(Of oDe).Filter.Eq(Function(x) x._id, oD._id), oD)

            k += 1
            ' k / lD.Count is evaluated as a Double before conversion, so 3 of 100 gives 3. With
            ' an empty batch the loop body never runs, so there is no division by zero.
            bgt.ReportProgress(CType(k / lD.Count * 100, Integer), New Object() {0, "Verificare declarații"})
            ' Cancellation is checked only after a record has been saved, so no record is left
            ' half-processed.
            If bgt.CancellationPending Then Exit For

        Next
        ' 100 is reported when the batch ends, including after cancellation or with an empty
        ' batch.
        bgt.ReportProgress(100, New Object() {0, "Verificare declarații"})
    End Sub


End Class
