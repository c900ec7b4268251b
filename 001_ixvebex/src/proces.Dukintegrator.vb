' Validates a chosen declaration by running an external Java validator in a background worker and,
' when modpasiv is 0, signs the validated PDF with the current token certificate. It also runs a
' VAT check of D390 or D394 declarations through vtva_xml. Both flows follow the same pattern:
' disable the form button, pass a file name to a BackgroundWorker whose DoWork handler puts a
' status string in e.Result, then show that result and re-enable the button in the completed
' handler. The worker handlers talk to the external process only through the file system, polling
' for result files under fixed deadlines. The remaining functions are self-contained helpers for
' text, paths, durations, hashes, payment symbols, list filling, install lookup and delays.
Imports IO = System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports WK.Libraries.BetterFolderBrowserNS
Imports MongoDB.Driver.Core
Imports MongoDB.Driver.GridFS
Imports System.IO
Imports System.Xml
Imports System.Net.Mail
Imports System.Text
Imports System.Threading
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.Security.Cryptography.X509Certificates
Imports DnsClient
Imports Org.BouncyCastle.Security
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports iTextSharp.text.pdf.security
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography
Imports MimeKit
Imports System.Net.Security
Imports System.Reflection
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary


Partial Public Class proces

    ''' <summary>
    ''' Starts validation, plus signing when modpasiv is 0. Signing needs a token entry in myTokens
    ''' keyed by the current certificate's serial number, so the PIN dialog runs first and the work
    ''' is refused if the entry is still missing.
    ''' </summary>
    Public Sub dukintegrator()

        If modpasiv = 0 Then
            If Not myTokens.ContainsKey(myCerts(myCurrentCert).sn) Then
                Dialog1.ShowDialog(Form1)
            End If
            ' Checked again after the dialog, because the dialog can be closed without adding a
            ' token entry.
            If Not myTokens.ContainsKey(myCerts(myCurrentCert).sn) Then
                probleme("Pentru semnare, este necesar pin-ul token-ului")
                Exit Sub
            End If
        End If

        Dim fd As FileDialog = New OpenFileDialog With {
                        .CheckFileExists = True, .CheckPathExists = True,
                        .Filter = "Fișier PDF, XML sau P7*|*.pdf;*.xml;*.p7*;",
                        .Title = "Alege o declarație pentru validare"
                    }
        If modpasiv = 0 Then fd.Title &= " și semnare"
        fd.Title &= " (fără transmitere)"
        If fd.ShowDialog() = DialogResult.OK Then
            ' The button stays disabled until dukintegrator_ready runs, so only one validation
            ' runs from the button at a time.
            Form1.Button_Dukintegrator.Enabled = False
            Dim fbw As New System.ComponentModel.BackgroundWorker
            AddHandler fbw.DoWork, AddressOf dukintegrator_bw
            AddHandler fbw.RunWorkerCompleted, AddressOf dukintegrator_ready
            fbw.RunWorkerAsync(fd.FileName)
        End If
    End Sub

    Private Sub dukintegrator_bw(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' Path parts are cut by hand. For "C:\d\decl.pdf", i is 5, nume is "decl", dest is
        ' "C:/d/", ft is "pdf" and fn_semnat is "C:/d/decl-validat.pdf". Removing four characters
        ' assumes a three-letter extension after the dot.
        Dim fn As String = e.Argument, i As Integer = fn.LastIndexOf("\") + 1, nume As String, fn_semnat As String
        nume = fn.Substring(i)
        nume = nume.Substring(0, nume.Length - 4)
        ' dest uses forward slashes because it is written into the java command line and also used
        ' in the File.Exists and File.Delete calls below.
        Dim dest As String = (fn.Substring(0, i)).Replace("\", "/"), ft As String = fn.Substring(fn.Length - 3, 3).ToLower
        fn_semnat = dest & nume & "-validat.pdf"
        Dim stare As String = "", myDe As New oDe, pdfr As PdfReader = Nothing, xmlDoc As New XmlDocument
        If fn.ToLower.EndsWith("xml") Then ft = "xml"

        If ft = "pdf" Then
            Try
                pdfr = New PdfReader(fn)
                ' A "universalCode" form field containing "J" marks the declaration with soft "J".
                Dim s = pdfr.AcroFields.GetField("universalCode")
                If Not IsNothing(s) AndAlso s.Contains("J") Then myDe.soft = "J"
                Dim st As String = extract_xml(pdfr)
                ' extract_xml signals failure with text that starts with "!". Storing it in
                ' stare_text makes the later check skip validation and report it.
                If st.StartsWith("!") Then
                    myDe.stare_text = st
                Else
                    xmlDoc.LoadXml(st)
                    analyse_xml(xmlDoc, myDe)
                End If
            Catch ex As Exception
                myDe.stare_text = "XML: " & ex.Message
            End Try
            ' The reader is closed on both paths. pdfr is reused later for the validated output.
            If Not IsNothing(pdfr) Then pdfr.Close()
        Else
            ' Every non-PDF input, XML included, is read as raw bytes and passed through
            ' extract_xmlpkcs, and soft is then forced to "J".
            Try
                Dim myPKCS7 As Byte() = IO.File.ReadAllBytes(fn), st As String
                st = extract_xmlpkcs(myPKCS7)
                myDe.soft = "J"
                xmlDoc.LoadXml(st)
                analyse_xml(xmlDoc, myDe)
                ' Types 4201, 4202 and 4203 parse correctly but are rejected with their own
                ' message.
                If {"4201", "4202", "4203"}.Contains(myDe.tip) Then myDe.stare_text = "XML: fișierul ales nu este un opis"
            Catch ex As Exception
                myDe.stare_text = "XML: " & ex.Message
            End Try
        End If
        ' Validation only starts when parsing left no error text.
        If myDe.stare_text = "" Then
            ' Each declaration type needs its own jar named after myDe.tip, for example tip "D112"
            ' needs "D112Pdf.jar" under dist\lib.
            If Not File.Exists(AppData & "dist\lib\" & myDe.tip & "Pdf.jar") Then
                stare = "DUKIntegrator inexistent pentru acest tip de declarație"
            Else
                Try
                    ' Outputs left by an earlier run are deleted first. Otherwise the polling
                    ' loops below would see an old r.txt or PDF and finish at once.
                    If File.Exists(dest & "e.txt") Then File.Delete(dest & "e.txt")
                    If File.Exists(dest & "r.txt") Then File.Delete(dest & "r.txt")
                    If File.Exists(fn_semnat) Then File.Delete(fn_semnat)
                    If File.Exists(dest & nume & "-semnat.pdf") Then File.Delete(dest & nume & "-semnat.pdf")
                    Dim dt1 As DateTime = DateTime.Now
                    Dim pi As New ProcessStartInfo("java")
                    ' The command passes the type, the input file, the r.txt error file, two zeros
                    ' and the output PDF path. Every path is quoted so that spaces survive.
                    pi.Arguments = "-jar """ & (AppData & "dist\DUKIntegrator.jar").Replace("\", "/") & """ -p " & myDe.tip & " """ & fn & """ """ & dest & "r.txt"" 0 0 """ & fn_semnat & """"
                    pi.WindowStyle = ProcessWindowStyle.Hidden
                    Dim pj As Process = Process.Start(pi)
                    ' The validator gets one minute, or thirty minutes for D406. The same t_end
                    ' also limits the retry loops further down.
                    Dim t_end As DateTime = DateTime.Now.AddMinutes(1)
                    If myDe.tip = "D406" Then t_end = DateTime.Now.AddMinutes(30)
                    ' Waits until the validator writes either its text result or the output PDF,
                    ' or until the deadline passes.
                    Do Until File.Exists(dest & "r.txt") OrElse File.Exists(fn_semnat) OrElse DateTime.Now >= t_end
                        Thread.Sleep(100)
                    Loop
                    ' r.txt can appear before the PDF. A further 10 seconds is given for the PDF,
                    ' which wins over r.txt when both exist.
                    Dim t_endrez As DateTime = DateTime.Now.AddSeconds(10)
                    Do Until File.Exists(fn_semnat) OrElse DateTime.Now >= t_endrez
                        Thread.Sleep(100)
                    Loop
                    If File.Exists(fn_semnat) Then
                        ' The PDF may still be open for writing by java, so opening is retried
                        ' every 100 ms. The post-test loop still tries once if t_end has already
                        ' passed.
                        Do
                            stare = "ok"
                            Try
                                pdfr = New PdfReader(fn_semnat)
                            Catch ex As Exception
                                stare = ex.Message
                            End Try
                            If stare <> "ok" Then Thread.Sleep(100)
                        Loop Until stare = "ok" Or DateTime.Now > t_end
                    ElseIf File.Exists(dest & "r.txt") Then
                        ' The contents of r.txt become the status message. Read errors and empty
                        ' reads are retried until text appears or t_end passes.
                        Do
                            Try
                                stare = System.IO.File.ReadAllText(dest & "r.txt")
                            Catch ex As Exception
                            End Try
                            If stare = "" Then Thread.Sleep(100)
                        Loop Until stare <> "" Or DateTime.Now > t_end
                    End If
                    ' The java process is killed if it is still running, whichever way the waiting
                    ' ended.
                    procstop(pj)
                    If File.Exists(dest & "r.txt") Then File.Delete(dest & "r.txt")
                    If stare = "" Then stare = "fără rezultat de la DUKIntegrator"
                    If stare = "ok" Then
                        If modpasiv = 0 Then
                            SetCurrentCertByCUI(myDe.cui)
                            Dim mytk As New oTkn
                            ' When SetCurrentCertByCUI leaves myCurrentCert empty, mytk stays a
                            ' new oTkn and its fields go to the signing call as they are.
                            If myCurrentCert <> "" Then mytk = myTokens(myCerts(myCurrentCert).sn)
                            Dim fs As New FileStream(dest & nume & "-semnat.pdf", FileMode.Create)
                            Try
                            ' The signature is added to pdfr, the validated PDF opened in the
                            ' retry loop, and written to a separate "-semnat.pdf" file.
                            ' ControlChars.NullChar keeps the PDF version.
                            Dim stamper As PdfStamper = PdfStamper.CreateSignature(pdfr, fs, ControlChars.NullChar)
                            Dim sap As PdfSignatureAppearance = stamper.SignatureAppearance
                            ' The visible signature is a 100 by 100 point box spanning x 500–600
                            ' and y 675–775 on page 1, in a field named "Signature1".
                            sap.SetVisibleSignature(New Rectangle(500, 775, 600, 675), 1, "Signature1")
                            sap.Reason = "Depunere declaratie"
                            sap.Acro6Layers = False
                            sap.Render = PdfSignatureAppearance.SignatureRender.Description
                            ' Makes a detached CMS signature with the token's external signature
                            ' and certificate chain. No CRL, OCSP or timestamp is passed, and size
                            ' 0 lets iText estimate the space it needs.
                            MakeSignature.SignDetached(sap, mytk.externalSignature, mytk.chain, Nothing, Nothing, Nothing, 0, CryptoStandard.CMS)
                            stamper.Close() : fs.Close() : pdfr.Close()
                            Catch ex As Exception
                                ' The streams are closed before rethrowing. The outer Catch then
                                ' turns the exception message into the status.
                                fs.Close() : pdfr.Close()
                                Throw
                            End Try
                            ' The intermediate "-validat.pdf" is removed, and the signed file is
                            ' opened at the end instead.
                            File.Delete(fn_semnat)
                            fn_semnat = dest & nume & "-semnat.pdf"
                        Else
                            pdfr.Close()
                        End If
                    End If
                    If stare = "ok" Then
                        If modpasiv = 0 Then
                            stare &= ". Validat și semnat"
                        Else
                            stare &= ". Validat"
                        End If
                        ' Elapsed time in seconds with three decimals, for example 2345 ms gives
                        ' "2.345".
                        stare &= " în " & ((DateTime.Now - dt1).TotalMilliseconds / 1000).ToString("0.000") & " secunde"
                    End If
                Catch ex As Exception
                    stare = ex.Message
                End Try
            End If
        Else
            stare = "Eroare " & myDe.stare_text
        End If
        ' Only a successful run opens the resulting PDF through its shell association.
        If stare.StartsWith("ok") Then Process.Start(fn_semnat)
        e.Result = stare
    End Sub

    Private Sub dukintegrator_ready(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' An exception escaping DoWork is shown through e.Error. Otherwise the status string is
        ' shown.
        MessageBox.Show(If(e.Error Is Nothing, e.Result, e.Error.Message), "DUKIntegrator", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Form1.Button_Dukintegrator.Enabled = True
    End Sub

    ''' <summary>
    ''' Adds up file lengths recursively through all subfolders. Any folder that cannot be listed
    ''' raises an exception to the caller.
    ''' </summary>
    Public Function getfoldersize(ByVal f As String) As Long
        Dim di As New IO.DirectoryInfo(f), ts As Long = 0
        For Each oFile As System.IO.FileInfo In di.GetFiles
            ts += oFile.Length
        Next
        For Each oDir As System.IO.DirectoryInfo In di.GetDirectories
            ts += getfoldersize(oDir.FullName)
        Next
        Return ts
    End Function

    ''' <summary>
    ''' Tests write access by creating and deleting a file with a fresh ObjectId as its name. Any
    ''' failure along the way returns False.
    ''' </summary>
    Public Function isfolderpermission(ByVal f As String) As Boolean
        Try
            f &= "\" & ObjectId.GenerateNewId.ToString
            My.Computer.FileSystem.WriteAllText(f, "*", False)
            System.IO.File.Delete(f)
            Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' With a record, a stored VAT report is downloaded from GridFS and opened at once. Otherwise
    ''' the stored PDF, or failing that the XML, is downloaded to temp under the record's _id and
    ''' checked. Without a record the user picks a file.
    ''' </summary>
    Public Sub verificaretva(Optional myDe As oDe = Nothing)
        Dim tmpfn As String = ""
        If Not IsNothing(myDe) Then
            tmpfn = AppData & "temp\" & myDe._id.ToString
            Dim fileBucket = New GridFSBucket(db)
            ' The stored files are tried in a fixed order of priority: report, PDF, XML.
            If myDe.file_vtva <> Object0 Then
                tmpfn &= ".vtva.pdf"
                Using stream As New FileStream(tmpfn, FileMode.Create, FileAccess.Write)
                    fileBucket.DownloadToStream(myDe.file_vtva, stream)
                    stream.Close()
                End Using
                Process.Start(tmpfn)
                Exit Sub
            ElseIf myDe.file_PDF <> Object0 Then
                tmpfn &= ".pdf"
                Using stream As New FileStream(tmpfn, FileMode.Create, FileAccess.Write)
                    fileBucket.DownloadToStream(myDe.file_PDF, stream)
                    stream.Close()
                End Using
            ElseIf myDe.file_XML <> Object0 Then
                tmpfn &= ".xml"
                Using stream As New FileStream(tmpfn, FileMode.Create, FileAccess.Write)
                    fileBucket.DownloadToStream(myDe.file_XML, stream)
                    stream.Close()
                End Using
            End If
        Else
            Dim fd As FileDialog = New OpenFileDialog With {
                .CheckFileExists = True, .CheckPathExists = True,
                .Filter = "Fișier PDF sau XML|*.pdf;*.xml;",
                .Title = "Alege o declarație D390 sau D394 pentru verificare TVA"
            }
            If fd.ShowDialog() = DialogResult.OK Then tmpfn = fd.FileName
        End If
        ' Nothing runs when the record has none of the files or the dialog was cancelled, because
        ' tmpfn is still empty.
        If tmpfn <> "" Then
            Form1.Button_VerificareD394.Enabled = False
            Dim fbw As New System.ComponentModel.BackgroundWorker
            AddHandler fbw.DoWork, AddressOf verificaretva_bw
            AddHandler fbw.RunWorkerCompleted, AddressOf verificaretva_ready
            fbw.RunWorkerAsync(tmpfn)
        End If
    End Sub

    Private Sub verificaretva_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        ' The report goes next to the input, for example "C:\t\abc.pdf" gives "C:\t\abc.vtva.pdf".
        Dim fn As String = e.Argument, dest As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(fn), System.IO.Path.GetFileNameWithoutExtension(fn) & ".vtva.pdf")
        Dim ft As String = "pdf", res As String = "", myDe As New oDe With {.soft = "TVA"}
        If fn.ToLower.EndsWith("xml") Then ft = "xml"
        Try
            ' The old report is deleted so that the Exists check at the end reflects only this
            ' run. A failed delete is ignored.
            If File.Exists(dest) Then File.Delete(dest)
        Catch ex As Exception
        End Try
        Dim xmlDoc As New XmlDocument

        If ft = "pdf" Then
            Try
                Dim pdfReader As New PdfReader(fn), stare As String
                stare = extract_xml(pdfReader)
                pdfReader.Close()
                If Not stare.StartsWith("!") Then
                    xmlDoc.LoadXml(stare)
                    analyse_xml(xmlDoc, myDe)
                Else
                    myDe.stare_text = stare
                End If
            Catch ex As Exception
                myDe.stare_text = "XML: " & ex.Message
            End Try
        Else
            Try
                ' Unlike dukintegrator, an XML file is loaded directly here, without
                ' extract_xmlpkcs.
                xmlDoc.Load(fn)
                analyse_xml(xmlDoc, myDe)
            Catch ex As Exception
                myDe.stare_text = "XML: " & ex.Message
            End Try
        End If
        If myDe.stare_text = "" Then
            If myDe.tip = "D390" Or myDe.tip = "D394" Then
                ' The company name is looked up in the "cf" collection by myDe.cui. vtva_xml then
                ' writes the report to dest and returns its message.
                Dim myCf As oCf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", myDe.cui)).FirstOrDefault
                If Not IsNothing(myCf) Then myDe.firma = myCf.firma
                res = vtva_xml(xmlDoc, myDe, dest)
            Else
                res = "Fișierul ales nu e D390 sau D394"
            End If
        Else
            res = "Eroare " & myDe.stare_text
        End If
        If System.IO.File.Exists(dest) Then Process.Start(dest)
        e.Result = res
    End Sub

    Private Sub verificaretva_ready(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Dim res As String = If(e.Error Is Nothing, e.Result, e.Error.Message)
        ' An empty result shows no message. Any other result, error or not, goes through probleme.
        If res <> "" Then probleme(res)
        Form1.Button_VerificareD394.Enabled = True
    End Sub

    ''' <summary>
    ''' Ends a validator or signer process that is still running once its result was read or its
    ''' deadline passed, and releases it. Nothing is done for a process that never started.
    ''' </summary>
    Private Sub procstop(p As Process)
        If IsNothing(p) Then Return
        Try
            If Not p.HasExited Then p.Kill()
        Catch ex As Exception
        End Try
        p.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces Romanian and Hungarian accented letters with plain ones, in both cedilla and
    ''' comma-below forms. For example "Ştefan Ţară" gives "Stefan Tara".
    ''' </summary>
    Public Function str_dia(ByVal s As String) As String
        Dim ro() As String = {"ă", "â", "î", "ş", "ș", "ţ", "ț",
                             "Ă", "Â", "Î", "Ş", "Ș", "Ţ", "Ț",
                             "á", "é", "í", "ó", "ö", "ő", "ú", "ü", "ű",
                             "Á", "É", "Í", "Ó", "Ö", "Ő", "Ú", "Ü", "Ű"}
        Dim lt() As String = {"a", "a", "i", "s", "s", "t", "t",
                             "A", "A", "I", "S", "S", "T", "T",
                              "a", "e", "i", "o", "o", "o", "u", "u", "u",
                             "A", "E", "I", "O", "O", "O", "U", "U", "U"}
        For i As Integer = 0 To ro.Length - 1
            s = s.Replace(ro(i), lt(i))
        Next
        Return s
    End Function

    ''' <summary>
    ''' Turns cedilla letters into comma-below letters, so "ş" becomes "ș". Text already using
    ''' comma-below is left unchanged.
    ''' </summary>
    Public Function str_diaro(ByVal s As String) As String
        Dim ro() As String = {"ş", "ţ", "Ş", "Ţ"}
        Dim lt() As String = {"ș", "ț", "Ș", "Ț"}
        For i As Integer = 0 To ro.Length - 1
            s = s.Replace(ro(i), lt(i))
        Next
        Return s
    End Function

    Public Function str_firma(ByVal s As String) As String
        ' Strips accents first, then drops every character that is not a word character, dot,
        ' hyphen, ampersand or space. For example "S.C. Ţară/Nouă SRL" gives "S.C. TaraNoua SRL".
        Return New System.Text.RegularExpressions.Regex("[^\w\.\-\& ]").Replace(str_dia(s), "")
    End Function

    ''' <summary>
    ''' Keeps a path at 259 characters by cutting the start of the file name only. Example: a folder
    ''' part of 100 characters and a name of 200 gives Substring(41), which keeps the last 159
    ''' characters of the name.
    ''' </summary>
    Public Function str_maxpath(ByVal s As String) As String
        If s.Length > 259 Then
            Dim s1 As String, s2 As String
            s1 = s.Substring(0, s.LastIndexOf("\") + 1)
            s2 = s.Substring(s.LastIndexOf("\") + 1)
            s2 = s2.Substring(s2.Length + s1.Length - 259)
            s = s1 & s2
        End If
        Return s
    End Function

    ''' <summary>
    ''' Formats seconds as short text. Durations above 2592000 seconds give 0", durations above a
    ''' day give rounded days, durations above an hour give rounded hours, and durations above a
    ''' minute give minutes and seconds. For example 125 gives 2'05" and 90000 gives "1 zi". A minus
    ''' sign is shown only when neg is True.
    ''' </summary>
    Public Function s2hms(ByVal vn As Long, Optional ByVal neg As Boolean = False) As String
        Dim s As String = "", v As String = If(vn < 0 And neg, "-", "")
        vn = Math.Abs(vn)
        If vn > 2592000 Then
            s = "0"""
        ElseIf vn > 24 * 60 * 60 Then
            Dim vnn As Double = Math.Round(vn / (24 * 60 * 60))
            s = vnn & If(vnn = 1, " zi", " zile")
        ElseIf vn > 60 * 60 Then
            Dim vnn As Double = Math.Round(vn / (60 * 60))
            s = vnn & If(vnn = 1, " oră", " ore")
        ElseIf vn > 60 Then
            s = Math.Floor(vn / 60) & "'" & (vn Mod 60).ToString("D2") & """"
        Else
            s = vn & """"
        End If
        Return v & s
    End Function

    ''' <summary>
    ''' Rewinds the stream before hashing, so the whole content is hashed whatever its position. The
    ''' result is 64 uppercase hex characters with the dashes removed.
    ''' </summary>
    Public Function gethash(ByRef ms As IO.Stream) As String
        ms.Position = 0
        Dim SHA256 = System.Security.Cryptography.HashAlgorithm.Create("SHA256")
        gethash = BitConverter.ToString(SHA256.ComputeHash(ms)).Replace("-", "")
    End Function

    ''' <summary>
    ''' Later checks override earlier ones, so email wins over SMS. "generate" applies only when
    ''' neither is set and pl_data is after the date literal. Otherwise a TVA_RMB payment gives
    ''' "ramburs", but a positive total of the other payments replaces it with "existente".
    ''' </summary>
    Public Function plsymbol_de(ByVal myDe As oDe) As String
        Dim pls As String = ""
        If myDe.sms_pl_id <> Object0 Then pls = "SMS"
        If myDe.email_pl_id <> Object0 Then pls = "email"
        If pls = "" AndAlso myDe.pl_data > #1/1/2011# Then pls &= "generate"
        If pls = "" Then
            Dim ti As Int64 = 0
            For Each myPl As oPlata In myDe.plati
                Select Case myPl.buget
                    Case "TVA_RMB" : pls = "ramburs"
                    Case Else : ti += myPl.val
                End Select
            Next
            If ti > 0 Then pls = "existente"
        End If
        Return pls
    End Function

    ''' <summary>
    ''' Same order of precedence as plsymbol_de, except that every payment counts toward the total
    ''' and there is no "ramburs" case.
    ''' </summary>
    Public Function plsymbol_sp(ByVal mySp As oSp) As String
        Dim pls As String = ""
        If mySp.sms_pl_id <> Object0 Then pls = "SMS"
        If mySp.email_pl_id <> Object0 Then pls = "email"
        If pls = "" AndAlso mySp.pl_data > #1/1/2011# Then pls &= "generate"
        If pls = "" AndAlso mySp.plati.Count > 0 Then
            Dim ti As Int64 = 0
            For Each myPl As oPlata In mySp.plati
                ti += myPl.val
            Next
            If ti > 0 Then pls = "existente"
        End If
        Return pls
    End Function

    ''' <summary>
    ''' ftrez is late-bound and only needs an Items collection. It gets a blank entry, then up to
    ''' three of the most used trez codes among cf records that are also in trez_id, then a blank
    ''' separator if any were added, then every entry of trez_id.
    ''' </summary>
    Public Sub trez_items(ByVal ftrez As Object)
        Dim myCfs_mem As New Dictionary(Of String, oTrez)
        ftrez.Items.Clear() : ftrez.Items.Add("")
        ' Gt("trez", "") keeps only records whose trez value is a non-empty string.
        Dim myCfs As List(Of oCf) = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Gt("trez", "")).ToList
        For Each myCf As oCf In myCfs
            If myCfs_mem.ContainsKey(myCf.trez) Then
                myCfs_mem(myCf.trez).nr += 1
            Else
                myCfs_mem.Add(myCf.trez, New oTrez With {.cod = myCf.trez})
            End If
        Next
        Dim myl As New List(Of oTrez)
        For Each mkv As KeyValuePair(Of String, oTrez) In myCfs_mem
            myl.Add(mkv.Value)
        Next
        ' Sorts by nr in descending order, so the most frequent codes are listed first.
        myl.Sort(
            Function(x As oTrez, y As oTrez)
                Return y.nr.CompareTo(x.nr)
            End Function
        )
        Dim nr As Integer = 0
        For Each oT As oTrez In myl
            If trez_id.ContainsKey(oT.cod) Then
                ftrez.Items.Add(trez_id(oT.cod).nume.Replace("Municipiul ", "") & " - " & oT.cod)
                ' The limit counts only codes found in trez_id, so codes missing from it do not
                ' use up the three places.
                nr += 1 : If nr > 2 Then Exit For
            End If
        Next
        If nr > 0 Then ftrez.Items.Add("")
        For Each mkv As KeyValuePair(Of String, oTrz) In trez_id
            ftrez.Items.Add(mkv.Value.nume.Replace("Municipiul ", "") & " - " & mkv.Key)
        Next
    End Sub

    ''' <summary>
    ''' Picks the greatest Server subfolder by string comparison, for example "...\4.4" over
    ''' "...\4.2". The path is returned only if that folder contains bin\mongo.exe, otherwise an
    ''' empty string.
    ''' </summary>
    Public Function getmongopath() As String
        Dim res As String = "", s As String = "C:\Program Files\MongoDB\Server\"
        If Not Directory.Exists(s) Then s = "C:\Program Files (x86)\MongoDB\Server\"
        If Directory.Exists(s) Then
            Dim di As DirectoryInfo = New DirectoryInfo(s)
            Dim subdirs = di.GetDirectories("*", System.IO.SearchOption.TopDirectoryOnly)
            For Each subdir In subdirs
                If subdir.FullName > res Then res = subdir.FullName
            Next
        End If
        If res <> "" AndAlso Not File.Exists(res & "\bin\mongo.exe") Then res = ""
        Return res
    End Function

    ''' <summary>
    ''' Minutes since time_init, rounded and clamped to 1 through 30, then multiplied and added to
    ''' now. For example, 12 minutes ago with multiply 2 gives now plus 24 minutes. Math.Round
    ''' rounds halves to even, so 2.5 minutes counts as 2.
    ''' </summary>
    Private Function addDelay(ByVal time_init As DateTime, Optional ByVal multiply As Integer = 1) As DateTime
        Dim m As Integer = 1
        If Not IsNothing(time_init) Then m = Math.Max(1, Math.Min(Math.Round((DateTime.Now - time_init.ToLocalTime).TotalMinutes), 30)) * multiply
        addDelay = DateTime.Now.AddMinutes(m)
    End Function

End Class
