' Runs as a BackgroundWorker job that submits a registration request to a remote web form and
' turns the reply into a filled PDF. f150_bw receives an oF150 and reads the stored confirmation
' PDF from GridFS. It posts that PDF with the company fields as multipart/form-data, scrapes nine
' values from the returned HTML and writes them onto a template page. Every outcome goes back
' through the same oF150 in e.Result, which f150_ready reads to show any message and re-enable
' Dialog4. The nested classes are plain records with defaults, several of them keyed for MongoDB
' through BsonId.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Driver
Imports System.IO
Imports MongoDB.Driver.GridFS
Imports System.ComponentModel
Imports System.Web
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Partial Public Class proces

    ''' <summary>
    ''' Failures never throw out of the normal path: each branch sets dt.msg, and dt.ok becomes True
    ''' only after the PDF is written and opened.
    ''' </summary>
    Private Sub f150_bw(sender As Object, e As DoWorkEventArgs)
        Dim dt As oF150 = e.Argument

        Dim beginURL As String = "https://www.anaf.ro/inregcalificat/"
        Dim wr As New accesswebpage With {.metoda = "GET", .url = beginURL}
        If wr.go Then

            ' The first GET only confirms that the page offers the upload field named
            ' documentconf, the same name the file part uses below.
            If wr.raspuns.Contains("documentconf") Then
                Dim str As New MemoryStream
                Dim gridFS As New GridFSBucket(Me.db)
                ' This download sits outside the Try, so a missing or unreadable confirmation file
                ' raises an exception that reaches f150_ready as e.Error.
                gridFS.DownloadToStream(dt.confirmare, str)
                Dim data As Byte() = str.ToArray
                str.Close()

                ' Random.Next is never negative, so if it returns 12345, the header announces 27
                ' dashes plus 12345, and every delimiter in the body gets two more dashes in
                ' front.
                Dim boundary As String = "---------------------------" + New Random().Next().ToString()
                wr = New accesswebpage With {.url = beginURL + "inregistrareCalificat.do", .contenttype = "multipart/form-data; boundary=" + boundary}
                boundary = "--" + boundary

                'scriu fisierul PDF
                Dim sb As New StringBuilder
                sb.Append(boundary)
                sb.Append(vbCrLf)
                sb.Append("Content-Disposition: form-data; name=""documentconf""; filename=""confirmare.pdf""" + vbCrLf)
                sb.Append("Content-Type: application/pdf" + vbCrLf)
                sb.Append(vbCrLf)
                ' Only the part headers go through UTF-8; the PDF bytes are written to the body
                ' unchanged, so binary content is never reinterpreted as text.
                Dim buffer As Byte() = Encoding.UTF8.GetBytes(sb.ToString)

                'scriu campuri text
                sb = New StringBuilder
                ' This leading CRLF ends the file part before the first text field's delimiter.
                sb.Append(vbCrLf)
                form_append(sb, boundary, "cnpcui", dt.cif)
                form_append(sb, boundary, "contribuabil", dt.nume)
                form_append(sb, boundary, "adresac", dt.adresa)
                ' The delimiter with a trailing "--" closes the multipart body.
                sb.Append(boundary + "--" + vbCrLf)
                Dim buffertxt As Byte() = Encoding.UTF8.GetBytes(sb.ToString)

                Dim mem As New MemoryStream
                ' The body is assembled as file-part headers, raw PDF bytes, then the text fields,
                ' matching the order the delimiters assume.
                mem.Write(buffer, 0, buffer.Length)
                mem.Write(data, 0, data.Length)
                mem.Write(buffertxt, 0, buffertxt.Length)
                wr.bytearray = mem.ToArray

                If wr.go Then
                    Dim res As String = wr.raspuns
                    ' A reply without the "cerere :" marker is treated as an error page, and at
                    ' most its first 300 characters become the message.
                    If Not res.Contains("cerere :") Then
                        If res.Length > 300 Then res = res.Substring(0, 300)
                        dt.msg = "Server ANAF: " + res
                    Else
                        ' Stripping LF and CR joins the HTML into one line, so the regex's "."
                        ' (which does not match newlines by default) can span what were separate
                        ' lines.
                        res = res.Replace(Convert.ToChar(10), "")
                        res = res.Replace(Convert.ToChar(13), "")
                        Try
                            'incep generarea PDFului
                            Dim text(8) As String
                            ' An empty request number aborts before any PDF is created.
                            text(0) = valueintre(res, "cerere :", "<").Trim
                            If text(0) = "" Then
                                dt.msg = "Formularul returnat de ANAF nu are număr de identificare cerere"
                                e.Result = dt
                                Exit Sub
                            End If
                            ' The capture is the text after &nbsp; inside a left-aligned paragraph
                            ' that follows a td with height="25"; the lazy quantifiers keep each
                            ' match to one cell.
                            Dim rg As New Regex("<td(?:\s{1,2})height=""25"">.*?<p align=""left"">&nbsp;(.+?)<\/p>")
                            Dim mt As Match = rg.Match(res)
                            ' When fewer than eight cells match, the failed Match yields an empty
                            ' group value, so this loop reports missing fields instead of
                            ' throwing.
                            For i = 1 To 8
                                text(i) = HttpUtility.HtmlDecode(mt.Groups(1).Value).Trim
                                If text(i) = "" Then
                                    dt.msg = "Formularul returnat de ANAF conține câmpuri necompletate"
                                    e.Result = dt
                                    Exit Sub
                                End If
                                mt = mt.NextMatch
                            Next

                            ' The output name depends only on the cif, and FileMode.Create
                            ' overwrites an earlier PDF for the same code.
                            Dim output_file As String = Me.AppData + "temp\F150-" + dt.cif + ".pdf"
                            Dim reader As New PdfReader(Me.AppData + "f150.pdf")
                            ' The new document takes the size of template page 1, which is stamped
                            ' at the origin so the text below lands on its printed layout.
                            Dim document As New Document(reader.GetPageSizeWithRotation(1))
                            Dim writer As PdfWriter = PdfWriter.GetInstance(document, New FileStream(output_file, FileMode.Create, FileAccess.Write))
                            document.Open()
                            Dim cb As PdfContentByte = writer.DirectContent
                            Dim page As PdfImportedPage = writer.GetImportedPage(reader, 1)
                            cb.AddTemplate(page, 0, 0)

                            FontFactory.RegisterDirectory(Environment.GetEnvironmentVariable("windir") + "\Fonts")
                            Dim fo12 As iTextSharp.text.Font = FontFactory.GetFont("Arial", BaseFont.IDENTITY_H, 12)
                            ' Identity-H lets the Times font show any Unicode glyph, including
                            ' diacritics; the font is not embedded, so a viewer must supply it.
                            Dim bf12 As BaseFont = BaseFont.CreateFont(Environment.GetEnvironmentVariable("windir") + "\Fonts\times.ttf", BaseFont.IDENTITY_H, BaseFont.NOT_EMBEDDED)

                            cb.SetColorFill(BaseColor.BLACK)
                            cb.SetFontAndSize(bf12, 12)
                            cb.BeginText()
                            ' Coordinates are points from the page's bottom-left corner and must
                            ' match the template; for example, the request number starts 181
                            ' points from the left and 802 up.
                            cb.ShowTextAligned(0, text(0), 181, 802, 0)
                            cb.ShowTextAligned(0, text(1), 166, 593, 0)
                            cb.ShowTextAligned(0, text(2), 166, 560, 0)
                            cb.ShowTextAligned(0, text(3), 166, 535, 0)
                            cb.ShowTextAligned(0, text(4), 166, 464, 0)
                            cb.ShowTextAligned(0, text(5), 166, 442, 0)
                            cb.ShowTextAligned(0, text(6), 166, 422, 0)
                            cb.ShowTextAligned(0, text(7), 166, 395, 0)
                            cb.ShowTextAligned(0, dt.reprezentant, 124, 270, 0)
                            cb.ShowTextAligned(0, dt.functie, 82, 257, 0)
                            cb.EndText()

                            Dim ct = New ColumnText(cb)
                            ' The ninth value may be long, so it wraps inside the box from x 166
                            ' to 550 and y 345 to 382 with 14-point leading instead of being drawn
                            ' on one line.
                            ct.SetSimpleColumn(New Phrase(text(8), fo12), 166, 382, 550, 345, 14, 0)
                            ct.Go()

                            ' Closing the document first flushes the page content through the
                            ' writer before the files are released and the result is opened in the
                            ' default viewer.
                            document.Close()
                            writer.Close()
                            reader.Close()
                            Process.Start(output_file)
                            dt.ok = True
                        Catch ex As Exception
                            dt.msg = ex.Message
                        End Try
                    End If
                Else : dt.msg = wr.err
                End If
            Else : dt.msg = "Accesarea paginii upload a eșuat."
            End If
        Else : dt.msg += wr.err
        End If

        e.Result = dt
    End Sub

    Private Sub f150_ready(sender As Object, e As RunWorkerCompletedEventArgs)
        ' When DoWork threw, reading e.Result would raise, so this branch reports the error and
        ' returns before touching it; both paths re-enable Dialog4.
        If e.Error IsNot Nothing Then
            probleme(e.Error.Message)
            Dialog4.f_ena(True)
            Exit Sub
        End If
        Dim dt As oF150 = e.Result
        ' An empty msg means success, so nothing is shown.
        If dt.msg <> "" Then probleme(dt.msg)
        Dialog4.f_ena(True)
    End Sub

    ''' <summary>
    ''' Each call writes one complete text part: delimiter, Content-Disposition header, blank line,
    ''' value, then CRLF, which the next delimiter or the closing one follows.
    ''' </summary>
    Private Sub form_append(ByRef c As StringBuilder, ByVal boundary As String, ByVal name As String, ByVal data As String)
        c.Append(boundary)
        c.Append(vbCrLf)
        c.Append("Content-Disposition: form-data; name=""" + name + """" + vbCrLf)
        c.Append(vbCrLf)
        c.Append(data)
        c.Append(vbCrLf)
    End Sub

    ''' <summary>
    ''' A string _id marked BsonId serves as the stored document key; stare_tip defaults to 20 for
    ''' new instances.
    ''' </summary>
    Public Class oUp
        <BsonId()> Public Property _id As String
        Public Property data As Date = Nothing
        Public Property stare_tip As Integer = 20
        Public Property stare_text As String = ""
    End Class
    ''' <summary>
    ''' Unlike its siblings, it has no BsonId attribute; the driver maps the member named _id to the
    ''' document key by convention.
    ''' </summary>
    Public Class oLg
        Public Property _id As ObjectId
        Public Property data As Date = Nothing
        Public Property cat As String = ""
        Public Property tip As Integer = 22
        Public Property cui As Long = 0
        Public Property des As String = ""
        Public Property usn As String = ""
    End Class
    ''' <summary>
    ''' All ObjectId fields refer to separately stored items. recip_data is set to the current time
    ''' when an instance is built, and deserialization replaces it only when the stored document has
    ''' that field.
    ''' </summary>
    Public Class oDe
        <BsonId()> Public Property _id As ObjectId
        Public Property hide As Boolean = False

        Public Property filename As String = ""

        Public Property firma As String = ""
        Public Property cui As Long = 0

        Public Property luna As String = ""
        Public Property tip As String = ""
        Public Property amef As String = ""
        Public Property soft As String = ""

        Public Property rect As Boolean = False

        Public Property file_PDF As ObjectId
        Public Property file_XFA As ObjectId
        Public Property file_XML As ObjectId
        Public Property file_hash As String = ""
        Public Property file_ZIP As ObjectId
        Public Property file_edit As ObjectId
        Public Property file_recip As ObjectId
        Public Property file_vtva As ObjectId

        Public Property recip_id As Long = 0
        Public Property recip_data As Date = Now

        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""

        Public Property time_init As Date = Nothing
        Public Property time_start As Date = Nothing
        Public Property time_stop As Date = Nothing

        'info plati din export pentru emitere in SPV
        Public Property plati As New List(Of oPlata)
        Public Property pl_data As Date = Nothing

        'info stare interact
        Public Property email_de_id As ObjectId
        Public Property email_pl_id As ObjectId
        Public Property sms_pl_id As ObjectId

        Public Property email_de_stare As Integer = 0
        Public Property email_pl_stare As Integer = 0
        Public Property sms_pl_stare As Integer = 0

        Public Property usn As String = ""
    End Class
    Public Class oRz
        <BsonId()> Public Property _id As String
        Public Property cui As Long = 0
        Public Property nui As Long = 0
        Public Property data As Date = Nothing
        Public Property zet As Integer = 0
        Public Property recip_id As Long = 0
        Public Property recip_data As Date = Nothing
        Public Property nrB As Integer = 0
        Public Property totB As Decimal = 0
        ''' <summary>
        ''' Both dictionaries are SortedDictionary, so they always enumerate in key order.
        ''' </summary>
        Public Property coteZ As New SortedDictionary(Of String, oRzc)
        Public Property pl As New SortedDictionary(Of String, Decimal)
    End Class
    Public Class oRzc
        Public Property valOp As Decimal = 0
        Public Property tva As Decimal = 0
    End Class
    ''' <summary>
    ''' Holds public fields rather than properties, all with empty or zero defaults.
    ''' </summary>
    Public Class oFo
        Public file As String = ""
        Public tip As String = ""
        Public per As String = ""
        Public url As String = ""
        Public row As Integer = 0
        Public xf As Long = 0
    End Class


End Class
