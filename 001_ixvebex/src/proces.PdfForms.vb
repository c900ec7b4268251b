' Fills and opens PDF forms: XFA templates under AppData\formulare are filled through PdfStamper,
' with XML taken from GridFS, from an XML template whose {TOKEN} placeholders are replaced with a
' company record from the Mongo "cf" collection, or from XML built in code. formular_bw runs as a
' BackgroundWorker DoWork handler and passes its oFormular, carrying ok, msg and the output path,
' through e.Result to formular_ready, which reports msg and opens the file. a4109dinspv reads the
' text of a stored PDF to find a NUI and a month, then hands them to formular_a4109. Most failures
' end up in probleme instead of propagating. Smaller helpers set up Excel printing and open GridFS
' files.
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net.Mail
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports iTextSharp.text.pdf
Imports iTextSharp.text.pdf.parser
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Search
Imports MimeKit
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports OfficeOpenXml.Table
Imports SharpCompress

Partial Public Class proces

    ''' <summary>
    ''' DoWork handler with three exclusive branches: copy data from an earlier declaration when
    ''' copyDe is set, prefill company data when cui is positive, otherwise copy the blank template.
    ''' It does nothing beyond setting msg when the template file is missing. It never touches the
    ''' UI and returns its oFormular through e.Result.
    ''' </summary>
    Private Sub formular_bw(sender As Object, e As DoWorkEventArgs)
        Dim myFormular As oFormular = e.Argument
        Dim fisier As String = AppData & "formulare\" & myFormular.formId.file
        ' msg is set first from formular_anaf. Success paths leave it in place, so formular_ready
        ' can show it even when ok is True. Failure paths overwrite it.
        myFormular.msg = formular_anaf(myFormular.formId)
        If File.Exists(fisier) Then
            If Not IsNothing(myFormular.copyDe) Then
                Dim pdfReader1 As PdfReader = Nothing
                Try
                    ' Captures the digits after "_A" so the template and the source declaration
                    ' can be compared by number. For example, "X_A12" yields "12".
                    Dim myRegex As New Regex("_A(\d+)")
                    pdfReader1 = New PdfReader(fisier)
                    Dim verPDF As String = "", verXFA As String = ""
                    ' The version is read from the universalCode node of the template's XFA DOM.
                    ' If there is no DOM or no such node, verXFA stays empty.
                    Dim domDocument As XmlDocument = pdfReader1.AcroFields.Xfa.DomDocument
                    If Not IsNothing(domDocument) Then
                        Dim oCollection As XmlNodeList = domDocument.GetElementsByTagName("universalCode")
                        If oCollection.Count > 0 Then
                            Dim mch2 As Match = myRegex.Match(oCollection(0).InnerText)
                            If mch2.Success Then
                                verXFA = mch2.Groups(1).Captures.Item(0).Value
                            End If
                        End If
                    End If
                    Dim mch1 As Match = myRegex.Match(myFormular.copyDe.soft)
                    If mch1.Success Then
                        verPDF = mch1.Groups(1).Captures.Item(0).Value
                    End If
                    ' Copying is allowed when both versions match or when either version is
                    ' unknown (empty). Only two known, differing versions block it.
                    If verPDF = verXFA Or verPDF = "" Or verXFA = "" Then
                        Dim oBucket As New GridFSBucket(db)
                        Dim oStream As New MemoryStream
                        ' Only a declaration whose file_XFA differs from Object0 has stored XFA
                        ' data to copy.
                        If myFormular.copyDe.file_XFA <> Object0 Then
                            oBucket.DownloadToStream(myFormular.copyDe.file_XFA, oStream)
                            ' Rewinds the stream after DownloadToStream has left it at the end;
                            ' otherwise Load would read nothing.
                            oStream.Position = 0
                            Dim xmlString As New XmlDocument
                            xmlString.Load(oStream)
                            ' The fourth argument opens the stamper in append mode, so the
                            ' template's original bytes are kept and the filled XFA is added as an
                            ' incremental update.
                            Dim pdfStamper1 As New PdfStamper(pdfReader1, New FileStream(myFormular.out, FileMode.Create), Nothing, True)
                            pdfStamper1.AcroFields.Xfa.FillXfaForm(xmlString.DocumentElement)
                            pdfStamper1.Close()
                            myFormular.ok = True
                        Else
                            myFormular.msg = "Declarația nu este un PDF editabil"
                            myFormular.ok = False
                        End If
                    Else
                        myFormular.msg = "Copierea datelor a eșuat. Declarația folosește o versiune mai veche de formular PDF editabil (" & verPDF & "), față de ultima versiune disponibilă (" & verXFA & ")"
                        myFormular.ok = False
                    End If
                    pdfReader1.Close()
                Catch ex As Exception
                    myFormular.msg = "Copierea datelor a eșuat." & Environment.NewLine & ex.Message
                    If Not IsNothing(pdfReader1) Then pdfReader1.Close()
                End Try
            ElseIf myFormular.cui > 0 Then
                Dim fisierXML As String = AppData & "formulare\" & myFormular.formId.file.Replace(".pdf", ".xml")
                If File.Exists(fisierXML) Then
                    Dim myReader As PdfReader = Nothing
                    Try
                        Dim myCol As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
                        Dim myCf As oCf = myCol.Find(Builders(Of oCf).Filter.Eq("_id", myFormular.cui)).FirstOrDefault
                        ' Only the first comma-separated phone number is used. A missing cf record
                        ' makes myCf Nothing, and the resulting exception is caught below and
                        ' reported in msg.
                        Dim myTel As String = myCf.tel.Split(",")(0)
                        Dim myEmail As String = myCf.emaildecl
                        Dim myRep As String = myCf.rep
                        Dim myRepI As String = ""
                        Dim myRepII As String = ""
                        ' For ids above this threshold, the company name stands in for the
                        ' representative name before it is split.
                        If myCf._id > 61917364224 Then myRep = myCf.firma
                        Dim mySplit As New List(Of String)(myRep.Split(" "))
                        ' A three-word name with a one-letter middle word, such as "Aaa B Ccc",
                        ' becomes NUME "Aaa", INITIALA "B" and PRENUME "Ccc". Otherwise the first
                        ' word is NUME and the remaining words joined by spaces are PRENUME. A
                        ' single word stays as NUME with the other two empty.
                        If mySplit.Count = 3 AndAlso mySplit(1).Length = 1 Then
                            myRep = mySplit(0)
                            myRepII = mySplit(1)
                            myRepI = mySplit(2)
                        Else
                            If mySplit.Count > 1 Then
                                myRep = mySplit(0)
                                mySplit.RemoveAt(0)
                                myRepI = String.Join(" ", mySplit)
                            End If
                        End If

                        Dim myFirma As String = myCf.firma
                        Dim myAdresa As String = myCf.adresa
                        ' The number is captured before the F1129 branch increments it, so the
                        ' form shows the pre-increment value while the stored counter moves one
                        ' ahead.
                        Dim myNrPFV As Integer = myCf.nropfv
                        Dim myNoUcode As String = ""
                        If myFormular.formId.tip = "F1129" Then
                            Dim pdfReader1 As New PdfReader(fisier)
                            Dim domDocument As XmlDocument = pdfReader1.AcroFields.Xfa.DomDocument
                            If Not IsNothing(domDocument) Then
                                Dim UcodeXFA As String = domDocument.InnerXml
                                ' Builds the UCODE value from whatever valueintre returns between
                                ' "F1129_A" and the next "<" in the template's XFA XML.
                                myNoUcode = "F1129_A" & valueintre(UcodeXFA, "F1129_A", "<")
                            End If
                            pdfReader1.Close()

                            ' Replaces every character that is not a word character, hyphen,
                            ' parenthesis, slash or space with a space. Double spaces are
                            ' collapsed in a single pass, so a run of three spaces only shrinks to
                            ' two.
                            Dim myRegexC As New Regex("[^\w\-\(\)\/ ]")
                            myFirma = str_dia(myRegexC.Replace(myCf.firma, " ").Replace("  ", " "))
                            myAdresa = str_dia(myRegexC.Replace(myCf.adresa, " ").Replace("  ", " ").Replace(" - ", "-"))
                            ' The F1129 name and address are cut to 30 and 69 characters after
                            ' cleaning.
                            If myFirma.Length > 30 Then myFirma = myFirma.Substring(0, 30)
                            If myAdresa.Length > 69 Then myAdresa = myAdresa.Substring(0, 69)
                            ' Persists the incremented counter right away, before the form is
                            ' written.
                            myCf.nropfv += 1
                            myCol.UpdateOne(Builders(Of oCf).Filter.Eq("_id", myCf._id),
                                            Builders(Of oCf).Update.Set("nropfv", myCf.nropfv))
                        End If

                        Dim judet As String = "", sector As String = ""
                        Dim codj As Integer = 0, scod As String = ""
                        Dim localitate As String = "", strada As String = "", numar As String = "", bloc As String = "", scara As String = "", etaj As String = "", apartament As String = ""
                        ' When reo_adres matches, groups 1 to 8 supply county, locality, street,
                        ' number, block, entrance, floor and apartment. When it does not match,
                        ' all of them stay empty and codj stays 0.
                        Dim myMatch As Match = reo_adres.Match(myCf.adresa)
                        If myMatch.Success Then
                            judet = myMatch.Groups(1).Value
                            ' The county's position in this list becomes its code. Index 0 is an
                            ' empty entry, so "Alba" gives 1 and "Calarasi" gives 51. A name not
                            ' in the list gives -1.
                            codj = Array.IndexOf({"", "Alba", "Arad", "Arges", "Bacau", "Bihor", "Bistrita-Nasaud", "Botosani", "Brasov", "Braila", "Buzau", "Caras-Severin", "Cluj",
                                                        "Constanta", "Covasna", "Dimbovita", "Dolj", "Galati", "Gorj", "Harghita", "Hunedoara", "Ialomita", "Iasi", "Ilfov",
                                                        "Maramures", "Mehedinti", "Mures", "Neamt", "Olt", "Prahova", "Satu-Mare", "Salaj", "Sibiu", "Suceava", "Teleorman",
                                                        "Timis", "Tulcea", "Vaslui", "Vilcea", "Vrancea", "Bucuresti", "", "", "", "", "",
                                                        "", "", "", "", "", "Calarasi", "Giurgiu"}, judet)
                            ' Formats the code to two digits: 5 becomes "05", and -1 becomes
                            ' "-01".
                            scod = codj.ToString("D2")
                            localitate = myMatch.Groups(2).Value
                            ' For Bucuresti the locality group holds the sector, so it moves to
                            ' SECTOR and the locality is fixed.
                            If judet = "Bucuresti" Then
                                sector = localitate
                                localitate = "BUCURESTI"
                            End If
                            strada = myMatch.Groups(3).Value.Replace("Str. ", "")
                            numar = myMatch.Groups(4).Value
                            bloc = myMatch.Groups(5).Value
                            scara = myMatch.Groups(6).Value
                            etaj = myMatch.Groups(7).Value
                            apartament = myMatch.Groups(8).Value
                        End If
                        Dim myCaen As String = ""
                        ' The CAEN code is left-padded to four digits (e.g. 123 becomes "0123").
                        ' Zero or below leaves it empty.
                        If myCf.caen > 0 Then myCaen = myCf.caen.ToString("D4")

                        Dim myIBAN As String = "", myBIC As String = "", myBanca As String = "", myIbanTrez As String = "", myBancaTrez As String = "", myExpl As String = "Transfer intre conturile proprii"
                        ' An IBAN passed in myFormular takes priority. Otherwise the first stored
                        ' account without "TREZ" is used, while the first account containing
                        ' "TREZ" fills the treasury slot.
                        If myFormular.iban <> "" Then myIBAN = myFormular.iban
                        If myCf.iban.Count > 0 Then
                            For Each myI As String In myCf.iban
                                If myI.Contains("TREZ") Then
                                    If myIbanTrez = "" Then myIbanTrez = myI
                                Else
                                    If myIBAN = "" Then myIBAN = myI
                                End If
                            Next
                            myBanca = iban2banca(myIBAN)
                            ' Characters 4 to 7 of an IBAN are the bank code. For
                            ' "RO49AAAA1B31007593840000" that is "AAAA", and the first swift_id
                            ' key whose first four characters equal it becomes the BIC.
                            Dim cod As String = If(myIBAN.Length >= 8, myIBAN.Substring(4, 4), "")
                            myBancaTrez = iban2banca(myIbanTrez).Replace("-", " ")
                            For Each myK As KeyValuePair(Of String, String) In swift_id
                                If cod = myK.Key.Substring(0, 4) Then
                                    myBIC = myK.Key
                                    Exit For
                                End If
                            Next
                        End If
                        ' When the normal and treasury IBANs are equal, including when both are
                        ' empty, the normal IBAN, its bank name and the transfer explanation are
                        ' blanked.
                        If myIBAN = myIbanTrez Then
                            myIBAN = ""
                            myBanca = ""
                            myExpl = ""
                        End If
                        Dim myRo As String = ""
                        If myCf.tiptva > 0 Then myRo = "RO"

                        ' Text fields go through HtmlEncode because they are spliced into XML
                        ' text; an unescaped "&" or "<" would make LoadXml below fail. Codes,
                        ' digits and IBANs are inserted raw.
                        Dim textXML As String = File.ReadAllText(fisierXML)
                        textXML = textXML.Replace("{ROTVA}", myRo)
                        textXML = textXML.Replace("{CIF}", myCf._id.ToString)
                        textXML = textXML.Replace("{REGCOM}", myCf.regcom)
                        textXML = textXML.Replace("{FIRMA}", System.Web.HttpUtility.HtmlEncode(myFirma))
                        textXML = textXML.Replace("{ADRESA}", System.Web.HttpUtility.HtmlEncode(myAdresa))
                        textXML = textXML.Replace("{CODPOSTAL}", myCf.cp)
                        textXML = textXML.Replace("{JUDET}", System.Web.HttpUtility.HtmlEncode(judet))
                        textXML = textXML.Replace("{JUDETID}", codj)
                        textXML = textXML.Replace("{JUDETNN}", scod)
                        textXML = textXML.Replace("{SECTOR}", sector)
                        textXML = textXML.Replace("{LOCALITATE}", System.Web.HttpUtility.HtmlEncode(localitate))
                        textXML = textXML.Replace("{STRADA}", System.Web.HttpUtility.HtmlEncode(strada))
                        textXML = textXML.Replace("{NUMAR}", System.Web.HttpUtility.HtmlEncode(numar))
                        textXML = textXML.Replace("{BLOC}", System.Web.HttpUtility.HtmlEncode(bloc))
                        textXML = textXML.Replace("{SCARA}", System.Web.HttpUtility.HtmlEncode(scara))
                        textXML = textXML.Replace("{ETAJ}", System.Web.HttpUtility.HtmlEncode(etaj))
                        textXML = textXML.Replace("{APARTAMENT}", System.Web.HttpUtility.HtmlEncode(apartament))
                        textXML = textXML.Replace("{TELEFON}", myTel)
                        textXML = textXML.Replace("{EMAIL}", System.Web.HttpUtility.HtmlEncode(myEmail))
                        textXML = textXML.Replace("{IBAN}", myIBAN)
                        textXML = textXML.Replace("{BIC}", myBIC)
                        textXML = textXML.Replace("{BANCA}", System.Web.HttpUtility.HtmlEncode(myBanca))
                        textXML = textXML.Replace("{AAAA}", Date.Today.ToString("yyyy"))
                        textXML = textXML.Replace("{LL}", Date.Today.ToString("MM"))
                        textXML = textXML.Replace("{ZZ}", Date.Today.ToString("dd"))
                        textXML = textXML.Replace("{IBANTREZ}", myIbanTrez)
                        textXML = textXML.Replace("{BANCATREZ}", System.Web.HttpUtility.HtmlEncode(myBancaTrez))
                        ' NRDOCUMENT is zero-padded to ten digits (42 becomes "0000000042"), while
                        ' NROP receives the same number unpadded.
                        textXML = textXML.Replace("{NRDOCUMENT}", myNrPFV.ToString("0000000000"))
                        textXML = textXML.Replace("{NROP}", myNrPFV)
                        textXML = textXML.Replace("{EXPLICATII}", myExpl)
                        textXML = textXML.Replace("{UCODE}", myNoUcode)
                        textXML = textXML.Replace("{NUME}", System.Web.HttpUtility.HtmlEncode(myRep))
                        textXML = textXML.Replace("{PRENUME}", System.Web.HttpUtility.HtmlEncode(myRepI))
                        textXML = textXML.Replace("{INITIALA}", System.Web.HttpUtility.HtmlEncode(myRepII))
                        textXML = textXML.Replace("{REPREZENTANT}", System.Web.HttpUtility.HtmlEncode(myCf.rep))
                        textXML = textXML.Replace("{FUNCTIE}", System.Web.HttpUtility.HtmlEncode(myCf.repfun))
                        textXML = textXML.Replace("{CAEN}", myCaen)
                        ' luna must be at least seven characters with the year in positions 0 to 3
                        ' and the month in positions 5 and 6, as in a "yyyy.MM" value; a shorter
                        ' value throws and is caught below.
                        textXML = textXML.Replace("{ANUL}", myFormular.luna.Substring(0, 4))
                        textXML = textXML.Replace("{LUNA}", myFormular.luna.Substring(5, 2))

                        Dim myXml As New XmlDocument
                        myXml.LoadXml(textXML)
                        Dim myXfa As XmlElement = myXml.DocumentElement
                        myReader = New PdfReader(fisier)
                        Dim pdfStamper1 As New PdfStamper(myReader, New FileStream(myFormular.out, FileMode.Create), Nothing, True)
                        pdfStamper1.AcroFields.Xfa.FillXfaForm(myXfa)
                        pdfStamper1.Close()
                        myReader.Close()

                        myFormular.ok = True
                    Catch ex As Exception
                        myFormular.msg = "Completarea datelor a eșuat." & Environment.NewLine & ex.Message
                        If Not IsNothing(myReader) Then myReader.Close()
                    End Try
                Else
                    myFormular.msg = "Completarea datelor a eșuat. Nu există model XML."
                End If
            Else
                Try
                    ' Clears attributes such as read-only on an existing output so File.Copy can
                    ' overwrite it. They are cleared again on the copy, because it inherits the
                    ' template's attributes.
                    If File.Exists(myFormular.out) Then File.SetAttributes(myFormular.out, FileAttributes.Normal)
                    File.Copy(fisier, myFormular.out, True)
                    File.SetAttributes(myFormular.out, FileAttributes.Normal)
                    myFormular.ok = True
                Catch ex As Exception
                    myFormular.msg = ex.Message
                End Try
            End If
        End If

        ' The result is assigned on every path, including a missing template, so formular_ready
        ' always receives an oFormular.
        e.Result = myFormular
    End Sub

    ''' <summary>
    ''' RunWorkerCompleted handler for formular_bw. It reports any message first, then opens the
    ''' output with its associated application only when ok is set.
    ''' </summary>
    Private Sub formular_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        Dim myFormular As oFormular = e.Result
        If myFormular.msg <> "" Then probleme(myFormular.msg)
        If myFormular.ok Then
            Try
                Process.Start(myFormular.out)
            Catch ex As Exception
                probleme("Deschiderea documentului a eșuat: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Takes month and NUI from the text of a stored PDF instead of from the caller, then looks up
    ''' the company by mySp.cui and delegates to formular_a4109. Each stage runs only if the
    ''' previous stage left myError empty.
    ''' </summary>
    Public Sub a4109dinspv(ByVal mySp As oSp)
        Dim oBucket As New GridFSBucket(db)
        Dim content As Byte() = {}
        Dim myError As String = ""
        Try
            content = oBucket.DownloadAsBytes(mySp.file_PDF)
        Catch ex As Exception
            myError = ex.Message
        End Try
        If myError = "" Then
            Dim textPage As String = ""
            Try
                Dim pdfReader1 As New PdfReader(content)
                Dim nope As Integer = pdfReader1.NumberOfPages
                ' PdfReader pages are 1-based. Text from all pages is concatenated, with a newline
                ' after each page.
                For ii As Integer = 1 To nope
                    textPage &= PdfTextExtractor.GetTextFromPage(pdfReader1, ii, New SimpleTextExtractionStrategy) & Environment.NewLine
                Next
            Catch ex As Exception
                myError = ex.Message
            End Try
            If myError = "" Then
                ' Singleline lets ".+?" cross line breaks, and the lazy quantifier takes the first
                ' ten-digit run after "NUI". Ten digits always fit in a Long.
                Dim myRegex As New Regex("NUI.+?(\d{10})", RegexOptions.Singleline)
                Dim myMatch As Match = myRegex.Match(textPage)
                If myMatch.Success Then
                    Dim NUI As Long = Long.Parse(myMatch.Groups(1).Captures.Item(0).Value)
                    ' The month pattern expects a lowercase name of 3 to 10 letters, a dot or
                    ' space, and a 20xx year. luna_dec's result is prefixed with "01." and its
                    ' spaces become dots to fit "dd.MM.yyyy". Without a match, luna keeps the
                    ' default Date, which formular_a4109 replaces with the previous month.
                    myRegex = New Regex("([a-z]{3,10}[\. ]20\d{2})", RegexOptions.Singleline)
                    myMatch = myRegex.Match(textPage)
                    Dim luna As New Date
                    If myMatch.Success Then luna = Date.ParseExact("01." & luna_dec(myMatch.Groups(1).Captures.Item(0).Value).Replace(" ", "."), "dd.MM.yyyy", CultureInfo.InvariantCulture)
                    Dim myCf As oCf = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq("_id", mySp.cui)).FirstOrDefault
                    If Not IsNothing(myCf) Then
                        formular_a4109(myCf, luna, NUI)
                    Else
                        myError = "firma nu este definită"
                    End If
                Else
                    myError = "NUI/lună nu au fost găsite"
                End If
            End If
        End If
        If myError <> "" Then probleme(myError)
    End Sub

    ''' <summary>
    ''' Fills the newest F4109 template from formulare with the AMEF numbers that amefsUsed reports
    ''' as unused, plus ams when given. The result goes to a file named from the company id and
    ''' period, which is opened on success.
    ''' </summary>
    Public Sub formular_a4109(ByVal myCf As oCf, Optional ByVal anlu As Date = Nothing, Optional ByVal ams As Long = 0)
        ' A date before the hard-coded cutoff, including the Nothing default, becomes the first
        ' day of the month before the current one.
        If anlu < #01/01/2011# Then anlu = New Date(Now.Year, Now.Month, 1).AddMonths(-1)
        Dim myF As New oFo
        Dim myError As String = ""
        Dim perAMEF As String = anlu.ToString("yyyy.MM")
        Dim myUsed As New amefsUsed(db, myCf, anlu)
        Dim amefs As List(Of Long) = myUsed.getAmefsUnused
        Dim amefsD As List(Of Long) = myUsed.getAmefsDeclaredUnused
        Dim isrec As Integer = myUsed.isrec
        ' An explicitly passed AMEF number is appended if it is not already listed, so it affects
        ' the comparison below.
        If ams > 0 AndAlso Not amefs.Contains(ams) Then
            amefs.Add(ams)
        End If
        If myError = "" Then
            ' Compares the two lists as comma-joined strings, so order matters: {5,7} against
            ' {5,7} gives "5,7" on both sides and counts as equal. Equal lists are rejected as
            ' already declared unless ams was passed; empty lists are always rejected.
            If String.Join(",", amefs.ToArray) = String.Join(",", amefsD.ToArray) Then
                If amefs.Count = 0 Then
                    myError = "Nu există AMEF neutilizate"
                ElseIf ams = 0 Then
                    myError = "AMEF neutilizate au fost deja declarate"
                End If
            End If
            For Each itm As oFo In formulare
                ' Keeps the F4109 entry with the highest per. If nothing matches, myF stays newly
                ' constructed, and the tip check below tells that case apart.
                If itm.tip = "F4109" And itm.per > myF.per Then myF = itm
            Next
        End If
        If myError = "" Then
            If myF.tip <> "" Then
                Dim pdfOut As String = outfolder(True) & "F4109_" & myCf._id & "_" & perAMEF & ".pdf"
                Dim fisier As String = AppData & "formulare\" & myF.file
                ' formular_anaf's message becomes myError, but stamping still runs when the
                ' template exists. Any stamping error is appended to it with a newline.
                myError = formular_anaf(myF)
                If File.Exists(fisier) Then
                    Dim outStream As New MemoryStream
                    Dim xmlWriter As New XmlTextWriter(outStream, System.Text.Encoding.UTF8)
                    xmlWriter.Formatting = Formatting.Indented
                    xmlWriter.WriteStartDocument()
                    ' The element nesting (form1/Antet/NumeDoc/Header, then cntFrm/tabel/amef,
                    ' then txt) has to match the template's XFA data structure for FillXfaForm to
                    ' place the values.
                    xmlWriter.WriteStartElement("form1", "")
                    xmlWriter.WriteStartElement("Antet", "")
                    xmlWriter.WriteStartElement("NumeDoc", "")
                    xmlWriter.WriteStartElement("Header", "")
                    xmlWriter.WriteElementString("initMsg", 1)
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteElementString("totalPlata_A", amefs.Count)
                    xmlWriter.WriteElementString("d_rec", isrec)
                    xmlWriter.WriteElementString("an_r", anlu.Year)
                    xmlWriter.WriteElementString("luna_r", anlu.Month)
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteStartElement("cntFrm", "")
                    xmlWriter.WriteElementString("cif", myCf._id.ToString)
                    xmlWriter.WriteElementString("denDS", myCf.firma)
                    xmlWriter.WriteStartElement("tabel", "")
                    xmlWriter.WriteStartElement("amef", "")
                    Dim i As Integer = 1
                    ' Each AMEF number is written as an id/nrAmef pair, with ids counting from 1
                    ' in list order.
                    For Each itm As Long In amefs
                        xmlWriter.WriteElementString("id", i)
                        xmlWriter.WriteElementString("nrAmef", itm)
                        i += 1
                    Next
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteStartElement("txt", "")
                    xmlWriter.WriteElementString("denAdmin", myCf.rep)
                    xmlWriter.WriteElementString("denAdmin", myCf.firma)
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndElement()
                    xmlWriter.WriteEndDocument()
                    xmlWriter.Close()

                    Dim xml As New XmlDocument
                    Dim xmlString As String = System.Text.Encoding.UTF8.GetString(outStream.ToArray)
                    ' Encoding.UTF8 makes XmlTextWriter emit a byte-order mark, which GetString
                    ' keeps as a leading U+FEFF character. Substring(1) drops it before LoadXml.
                    xml.LoadXml(xmlString.Substring(1))

                    Dim xmlNode As XmlNode = xml.SelectSingleNode("/form1")
                    Dim pdfReader1 As PdfReader = Nothing
                    Dim filled As Boolean = False
                    Try
                        pdfReader1 = New PdfReader(fisier)
                        Dim pdfStamper1 As New PdfStamper(pdfReader1, New FileStream(pdfOut, FileMode.Create), Nothing, True)
                        pdfStamper1.AcroFields.Xfa.FillXfaForm(xmlNode)
                        pdfStamper1.Close()
                        filled = True
                    Catch ex As Exception
                        myError &= If(myError <> "", Environment.NewLine, "") & ex.Message
                    Finally
                        If Not IsNothing(pdfReader1) Then pdfReader1.Close()
                    End Try
                    ' The output opens only when stamping completed, even if formular_anaf
                    ' reported something.
                    If filled Then Process.Start(pdfOut)
                End If
            End If
        End If
        If myError <> "" Then probleme(myError)
    End Sub

    ''' <summary>
    ''' Returns the path of the newest F1129 template, or "" after reporting through probleme, so
    ''' callers must check for an empty result.
    ''' </summary>
    Function formular_opem() As String
        Dim myF As New oFo
        Dim myError As String = ""
        For Each itm In formulare
            If itm.tip = "F1129" And itm.per > myF.per Then myF = itm
        Next

        If myF.tip <> "" Then
            Dim fisier As String = AppData & "formulare\" & myF.file
            myError = formular_anaf(myF)
            If File.Exists(fisier) Then
                Return fisier
            Else
                If myError = "" Then myError = "Șablonul nu există"
            End If
        Else
            myError = "Formularul nu este în listă"
        End If

        If myError <> "" Then probleme(myError)

        Return ""
    End Function

    ''' <summary>
    ''' Sets title and author, then prepares each worksheet for A4 printing scaled to one page wide.
    ''' FitToHeight 0 leaves the page count in height unlimited.
    ''' </summary>
    Sub xlsxfit(ByRef p As ExcelPackage, ByVal titlu As String)
        p.Workbook.Properties.Title = titlu
        p.Workbook.Properties.Author = "IxveBex"
        For Each ws In p.Workbook.Worksheets
            ws.PrinterSettings.PaperSize = ePaperSize.A4
            Dim w As Integer = 0
            ' Sums column widths for the used range; each width is converted to Integer as it is
            ' added.
            For i = 1 To ws.Dimension.End.Column
                w += ws.Column(i).Width
            Next
            ' A total width under 145 prints portrait, otherwise landscape. For example, three
            ' columns of width 50 sum to 150 and print landscape.
            If w < 145 * 1 Then
                ws.PrinterSettings.Orientation = eOrientation.Portrait
            Else
                ws.PrinterSettings.Orientation = eOrientation.Landscape
            End If
            ws.PrinterSettings.FitToPage = True
            ws.PrinterSettings.FitToWidth = 1
            ws.PrinterSettings.FitToHeight = 0
            ' Repeats row 1 as the title row on every printed page. "&P" in the header prints the
            ' page number.
            ws.PrinterSettings.RepeatRows = ws.Cells("$1:$1")
            With ws.HeaderFooter.OddHeader
                .LeftAlignedText = "IxveBex"
                .RightAlignedText = "&P"
            End With
            ws.HeaderFooter.differentFirst = False
            ws.HeaderFooter.differentOddEven = False
        Next
    End Sub

    ''' <summary>
    ''' Downloads the GridFS file with id i into AppData\temp under the given name, overwriting any
    ''' existing file, then opens it with its associated application. Failures are reported through
    ''' probleme.
    ''' </summary>
    Sub openfileObjectId(ByVal i As ObjectId, ByVal filename As String)
        Dim oBucket As New GridFSBucket(db)
        Try
            oBucket.Find(Builders(Of GridFSFileInfo).Filter.Eq("_id", i)).FirstOrDefault
            Dim myFile As String = AppData & "temp\" & filename
            Using oStream As New FileStream(myFile, FileMode.Create, FileAccess.Write)
                oBucket.DownloadToStream(i, oStream)
                oStream.Close()
            End Using
            Process.Start(myFile)
        Catch ex As Exception
            probleme("Deschiderea fișierului a eșuat. " & ex.Message)
        End Try
    End Sub
End Class
