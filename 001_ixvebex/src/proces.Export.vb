' Exports stored records (declarations, invoices, transports and SPV messages) from MongoDB GridFS
' to disk, with one filepath_* and one export_* method per record kind. Each export_* first gets
' an extension-less base path from its filepath_* sibling, which fills a settings template. It
' then creates the target directory and downloads each attached file whose id differs from Object0
' and whose settings flag is on, adding a suffix for each file type. A failure ends the downloads,
' is reported in the last element of the returned string array, and is logged to the "lg"
' collection only when no settings object was passed. Small string, cloning and timestamp helpers
' follow.
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports MimeKit
Imports System.Xml
Imports System.Web
Imports SharpCompress
Imports SharpCompress.Common
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports MailKit.Net.Smtp
Imports MailKit
Imports MongoDB.Driver.GridFS
Partial Public Class proces
    ''' <summary>
    ''' Every file id is compared against this field; an id equal to it means no file is attached,
    ''' and the matching download is skipped.
    ''' </summary>
    Public Object0 As MongoDB.Bson.ObjectId
    ''' <summary>
    ''' Builds the declaration base path by substituting tokens in sy.formdecl. The result has no
    ''' extension, so callers add ".pdf", ".xml" and so on. filepath_rc repeats these steps with
    ''' sy.formrecp, so a change here usually needs the same change there.
    ''' </summary>
    Public Function filepath_de(de As oDe, sy As oSy, Optional folder As String = "") As String
        Dim myFilename As String = de.filename
        Dim myfile_tipdoc As String = de.tip
        ' These placeholders are kept when de.luna is not 7 characters long, so {AAAA} and {LL}
        ' then come out literally as AAAA and LL.
        Dim dataAn As String = "AAAA"
        Dim dataLuna As String = "LL"
        Dim myAli As String = ""
        If de.rect Then myfile_tipdoc += "R"
        If myFilename = "" Then myFilename = de._id.ToString()
        ' Assumes a 7-character luna shaped as year, dash, month. For "abcd-ef", characters 0–3
        ' give "abcd" and characters 5–6 give "ef"; the dash at index 4 is skipped.
        If de.luna.Length = 7 Then
            dataAn = de.luna.Substring(0, 4)
            dataLuna = de.luna.Substring(5, 2)
        End If
        ' For type A4200 with an amef of at least 10 characters, only its first 10 are added. For
        ' example, tip A4200 with rect set and amef "0123456789XY" gives "A4200R_0123456789".
        If de.tip = "A4200" AndAlso de.amef.Length >= 10 Then myfile_tipdoc += "_" & de.amef.Substring(0, 10)
        Dim filepath = sy.ie_folder
        If Not filepath.EndsWith("\") Then filepath += "\"
        ' A template starting with a drive ("X:\") or a UNC prefix ("\\") is treated as absolute,
        ' and the ie_folder base is dropped. The length check guarantees that Substring(1, 2) has
        ' characters to read.
        If sy.formdecl.Length > 2 AndAlso (sy.formdecl.Substring(1, 2) = ":\" Or sy.formdecl.Substring(0, 2) = "\\") Then filepath = ""
        ' The client record is queried only when the template uses {ALI}. If no "cf" document has
        ' this cui as its Long _id, {ALI} becomes empty.
        If sy.formdecl.Contains("{ALI}") Then
            Dim cfdata = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", de.cui)).FirstOrDefault
            If Not IsNothing(cfdata) Then
                myAli = cfdata.ali
            End If
        End If
        ' Tokens are replaced by plain string substitution in the order written, and tokens
        ' missing from the template are ignored. {DAT} uses the receipt date after toRomanianTime.
        filepath += sy.formdecl.Replace("{DEC}", myFilename).Replace("{NUM}", str_firma(de.firma)).Replace("{ALI}", myAli).Replace("{CIF}", de.cui.ToString).Replace("{LUA}", de.luna).Replace("{DAT}", de.recip_data.toRomanianTime().ToString("yyyy-MM-dd")).Replace("{AAAA}", dataAn).Replace("{LL}", dataLuna).Replace("{IDD}", de.recip_id.ToString).Replace("{TIP}", myfile_tipdoc).Replace("{UID}", de._id.ToString())
        ' With a folder argument the template's directories are discarded. ".pdf" is added so that
        ' GetFileNameWithoutExtension strips only that suffix and keeps dots inside the name, e.g.
        ' "a\b\x.y" becomes "x.y". Folder "-" returns that bare name; any other value puts the
        ' folder and a backslash in front of it.
        If folder <> "" Then
            filepath = Path.GetFileNameWithoutExtension(filepath & ".pdf")
            If folder <> "-" Then filepath = folder & "\" & filepath
        End If
        Return filepath
    End Function

    ''' <summary>
    ''' Works like filepath_de but is driven by sy.formrecp. It gives the base path of the receipt
    ''' file that export_de writes as its seventh output.
    ''' </summary>
    Public Function filepath_rc(de As oDe, sy As oSy, Optional folder As String = "") As String
        Dim myFilename As String = de.filename
        Dim myfile_tipdoc As String = de.tip
        Dim dataAn As String = "AAAA"
        Dim dataLuna As String = "LL"
        Dim myAli As String = ""
        If de.rect Then myfile_tipdoc += "R"
        If myFilename = "" Then myFilename = de._id.ToString()
        If de.luna.Length = 7 Then
            dataAn = de.luna.Substring(0, 4)
            dataLuna = de.luna.Substring(5, 2)
        End If
        If de.tip = "A4200" AndAlso de.amef.Length >= 10 Then myfile_tipdoc += "_" & de.amef.Substring(0, 10)
        Dim filepath = sy.ie_folder
        If Not filepath.EndsWith("\") Then filepath += "\"
        If sy.formrecp.Length > 2 AndAlso (sy.formrecp.Substring(1, 2) = ":\" Or sy.formrecp.Substring(0, 2) = "\\") Then filepath = ""
        If sy.formrecp.Contains("{ALI}") Then
            Dim cfdata = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", de.cui)).FirstOrDefault
            If Not IsNothing(cfdata) Then
                myAli = cfdata.ali
            End If
        End If
        filepath += sy.formrecp.Replace("{DEC}", myFilename).Replace("{NUM}", str_firma(de.firma)).Replace("{ALI}", myAli).Replace("{CIF}", de.cui.ToString).Replace("{LUA}", de.luna).Replace("{DAT}", de.recip_data.toRomanianTime().ToString("yyyy-MM-dd")).Replace("{AAAA}", dataAn).Replace("{LL}", dataLuna).Replace("{IDD}", de.recip_id.ToString).Replace("{TIP}", myfile_tipdoc).Replace("{UID}", de._id.ToString())
        If folder <> "" Then
            filepath = Path.GetFileNameWithoutExtension(filepath & ".pdf")
            If folder <> "-" Then filepath = folder & "\" & filepath
        End If
        Return filepath
    End Function

    ''' <summary>
    ''' Writes up to seven files for one declaration and returns 13 strings: firma, cui, luna, the
    ''' type label, recip_id, seven paths (empty when not written) and the status text.
    ''' </summary>
    Public Function export_de(de As oDe, Optional sy As oSy = Nothing, Optional folder As String = "") As String()
        Dim isAuto = False
        ' With no settings the run counts as automatic: the shared mySet is used and failures are
        ' logged. Callers that pass sy get the status only in the return value.
        If IsNothing(sy) Then
            sy = mySet
            isAuto = True
        End If
        Dim outputExp As String = "fără fișier"
        Dim export1_path As String = ""
        Dim export2_path As String = ""
        Dim export3_path As String = ""
        Dim export4_path As String = ""
        Dim export5_path As String = ""
        Dim export6_path As String = ""
        Dim export7_path As String = ""
        Dim childpath As String = ""
        ' Builds the same type label that the path methods use for {TIP}, here for the returned
        ' array.
        Dim myfile_tipdoc As String = de.tip
        If de.rect Then myfile_tipdoc += "R"
        If de.tip = "A4200" AndAlso de.amef.Length >= 10 Then myfile_tipdoc += "_" & de.amef.Substring(0, 10)
        Dim filepath_d = filepath_de(de, sy, folder)
        Dim filepath_r = filepath_rc(de, sy, folder)
        Try
            ' Both the declaration and the receipt directories are created before any download,
            ' because the two templates can point to different folders.
            Dim myFile_directory = Path.GetDirectoryName(filepath_d & ".pdf")
            If Not Directory.Exists(myFile_directory) Then Directory.CreateDirectory(myFile_directory)
            myFile_directory = Path.GetDirectoryName(filepath_r & ".pdf")
            If Not Directory.Exists(myFile_directory) Then Directory.CreateDirectory(myFile_directory)
            Dim bucket As New GridFSBucket(db)
            ' Only the main PDF sets the status to "ok". The other files leave the initial text in
            ' place, so a declaration without a main PDF reports that text even if other files
            ' were exported.
            If sy.extpdfs AndAlso de.file_PDF <> Object0 Then
                childpath = filepath_d & ".pdf"
                ' FileMode.Create overwrites any existing file of the same name.
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_PDF, stream)
                    stream.Close()
                    outputExp = "ok"
                    export1_path = childpath
                End Using
            End If
            ' The .edit.pdf, .vtva.pdf, .date.xml and .zip outputs are all controlled by extzips,
            ' whatever their format; only the plain .xml uses extxmls.
            If sy.extzips AndAlso de.file_edit <> Object0 Then
                childpath = filepath_d & ".edit.pdf"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_edit, stream)
                    stream.Close()
                    export2_path = childpath
                End Using
            End If
            If sy.extzips AndAlso de.file_vtva <> Object0 Then
                childpath = filepath_d & ".vtva.pdf"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_vtva, stream)
                    stream.Close()
                    export3_path = childpath
                End Using
            End If
            If sy.extxmls AndAlso de.file_XML <> Object0 Then
                childpath = filepath_d & ".xml"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_XML, stream)
                    stream.Close()
                    export4_path = childpath
                End Using
            End If
            If sy.extzips AndAlso de.file_XFA <> Object0 Then
                childpath = filepath_d & ".date.xml"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_XFA, stream)
                    stream.Close()
                    export5_path = childpath
                End Using
            End If
            If sy.extzips AndAlso de.file_ZIP <> Object0 Then
                childpath = filepath_d & ".zip"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_ZIP, stream)
                    stream.Close()
                    export6_path = childpath
                End Using
            End If
            ' The receipt PDF goes to the separate filepath_r base and, like the main PDF, needs
            ' extpdfs.
            If sy.extpdfs AndAlso de.file_recip <> Object0 Then
                childpath = filepath_r & ".pdf"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(de.file_recip, stream)
                    stream.Close()
                    export7_path = childpath
                End Using
            End If
        Catch ex As Exception
            ' The first exception stops all remaining downloads. The message names the file being
            ' written, and paths already set stay in the result.
            outputExp = ex.Message & " (" & childpath & ")"
        End Try
        ' Logged under category "Declarații" with the current user name, only for automatic runs.
        If outputExp <> "ok" AndAlso isAuto Then
            Dim log As New oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "Declarații",
                                        .cui = de.cui, .des = "Eroare export " & outputExp, .usn = myUsername}
            db.GetCollection(Of oLg)("lg").InsertOne(log)
        End If
        Return {de.firma, de.cui, de.luna, myfile_tipdoc, de.recip_id, export1_path, export2_path, export3_path, export4_path,
            export5_path, export6_path, export7_path, outputExp}
    End Function

    ''' <summary>
    ''' Builds the invoice base path from sy.formfa. Unlike declarations, every date token comes
    ''' from fact_data after toRomanianTime: {LUA} as yyyy.MM and {ZZ} as the day. {SPL}, {BUY} and
    ''' {NR} pass the supplier, the buyer and the invoice number through str_firma.
    ''' </summary>
    Public Function filepath_fa(fa As oFa, sy As oSy, Optional folder As String = "") As String
        Dim myFilename As String = fa.filename
        Dim myAli As String = ""
        If myFilename = "" Then myFilename = fa._id.ToString()
        Dim filepath = sy.ie_folder
        If Not filepath.EndsWith("\") Then filepath += "\"
        If sy.formfa.Length > 2 AndAlso (sy.formfa.Substring(1, 2) = ":\" Or sy.formfa.Substring(0, 2) = "\\") Then filepath = ""
        If sy.formfa.Contains("{ALI}") Then
            Dim cfdata = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", fa.cui)).FirstOrDefault
            If Not IsNothing(cfdata) Then
                myAli = cfdata.ali
            End If
        End If
        filepath += sy.formfa.Replace("{DEC}", myFilename).Replace("{NUM}", str_firma(fa.firma)).Replace("{ALI}", myAli).Replace("{CIF}", fa.cui).Replace("{SPL}", str_firma(fa.firma_f)).Replace("{BUY}", str_firma(fa.firma_c)).Replace("{LUA}", fa.fact_data.toRomanianTime().ToString("yyyy.MM")).Replace("{DAT}", fa.fact_data.toRomanianTime().ToString("yyyy-MM-dd")).Replace("{AAAA}", fa.fact_data.toRomanianTime().ToString("yyyy")).Replace("{LL}", fa.fact_data.toRomanianTime().ToString("MM")).Replace("{ZZ}", fa.fact_data.toRomanianTime().ToString("dd")).Replace("{IDD}", fa.recip_id).Replace("{IDE}", fa.mesaj_id).Replace("{TIP}", fa.tip).Replace("{NR}", str_firma(fa.fact_id)).Replace("{UID}", fa._id.ToString)
        If folder <> "" Then
            filepath = Path.GetFileNameWithoutExtension(filepath & ".pdf")
            If folder <> "-" Then filepath = folder & "\" & filepath
        End If
        Return filepath
    End Function

    ''' <summary>
    ''' Exports one invoice: an .xml when extxmls is on, a .pdf rendered by exml from that stored
    ''' XML when extpdfs is on, and the .zip when extzips is on. Returns nine strings: firma, cui,
    ''' invoice date, fact_id, recip_id, XML path, ZIP path, PDF path and status.
    ''' </summary>
    Public Function export_fa(fa As oFa, Optional sy As oSy = Nothing, Optional folder As String = "") As String()
        Dim isAuto = False
        If IsNothing(sy) Then
            sy = mySet
            isAuto = True
        End If
        Dim outputExp As String = "fără fișier"
        Dim export1_path As String = ""
        Dim export2_path As String = ""
        Dim export3_path As String = ""
        Dim childpath As String = ""
        Dim basepath As String = filepath_fa(fa, sy, folder)
        Try
            Dim myFile_directory = Path.GetDirectoryName(basepath & ".pdf")
            If Not Directory.Exists(myFile_directory) Then Directory.CreateDirectory(myFile_directory)
            Dim bucket As New GridFSBucket(db)
            ' Both the XML and the PDF outputs need file_XML; without it only the ZIP can be
            ' written.
            If fa.file_XML <> Object0 Then
                If sy.extxmls Then
                    childpath = basepath & ".xml"
                    Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                        bucket.DownloadToStream(fa.file_XML, stream)
                        stream.Close()
                        outputExp = "ok"
                        export1_path = childpath
                    End Using
                End If
                ' The PDF is generated rather than downloaded, and it does not set "ok". With only
                ' extpdfs on, the status stays at the initial text even when the PDF was written.
                ' exml needs myFa set before buildFacturaPDF is called.
                If sy.extpdfs Then
                    Dim e As exml = New exml(fa.file_XML, db)
                    e.myFa = fa
                    childpath = basepath & ".pdf"
                    e.buildFacturaPDF(childpath)
                    export3_path = childpath
                End If
            End If
            ' A written ZIP also sets "ok", so the status reads "ok" if either the XML or the ZIP
            ' was written.
            If sy.extzips AndAlso fa.file_ZIP <> Object0 Then
                childpath = basepath & ".zip"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(fa.file_ZIP, stream)
                    stream.Close()
                    outputExp = "ok"
                    export2_path = childpath
                End Using
            End If
        Catch ex As Exception
            outputExp = ex.Message & " (" & childpath & ")"
        End Try
        If outputExp <> "ok" AndAlso isAuto Then
            Dim log As New oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "Facturi",
                                        .cui = fa.cui, .des = "Eroare export " & outputExp, .usn = myUsername}
            db.GetCollection(Of oLg)("lg").InsertOne(log)
        End If
        Return {fa.firma, fa.cui, fa.fact_data.toRomanianTime().ToString("yyyy-MM-dd"), fa.fact_id, fa.recip_id, export1_path, export2_path, export3_path, outputExp}
    End Function
    ''' <summary>
    ''' Builds the transport base path from sy.formtr, with dates taken from tr_data. {IDD} is
    ''' recip_uit, {REF} is tr_ref and {NR} is the vehicle passed through str_firma.
    ''' </summary>
    Public Function filepath_tr(tr As oTr, sy As oSy, Optional folder As String = "") As String
        Dim myFilename As String = tr.filename
        Dim myAli As String = ""
        If myFilename = "" Then myFilename = tr._id.ToString()
        Dim filepath = sy.ie_folder
        If Not filepath.EndsWith("\") Then filepath += "\"
        If sy.formtr.Length > 2 AndAlso (sy.formtr.Substring(1, 2) = ":\" Or sy.formtr.Substring(0, 2) = "\\") Then filepath = ""
        If sy.formtr.Contains("{ALI}") Then
            Dim cfdata = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", tr.cui)).FirstOrDefault
            If Not IsNothing(cfdata) Then
                myAli = cfdata.ali
            End If
        End If
        filepath += sy.formtr.Replace("{DEC}", myFilename).Replace("{NUM}", str_firma(tr.firma)).Replace("{ALI}", myAli).Replace("{CIF}", tr.cui).Replace("{PAR}", str_firma(tr.firma_p)).Replace("{TRA}", str_firma(tr.firma_t)).Replace("{LUA}", tr.tr_data.toRomanianTime().ToString("yyyy.MM")).Replace("{DAT}", tr.tr_data.toRomanianTime().ToString("yyyy-MM-dd")).Replace("{AAAA}", tr.tr_data.toRomanianTime().ToString("yyyy")).Replace("{LL}", tr.tr_data.toRomanianTime().ToString("MM")).Replace("{ZZ}", tr.tr_data.toRomanianTime().ToString("dd")).Replace("{IDD}", tr.recip_uit).Replace("{REF}", tr.tr_ref).Replace("{NR}", str_firma(tr.vehicul)).Replace("{UID}", tr._id.ToString)
        If folder <> "" Then
            filepath = Path.GetFileNameWithoutExtension(filepath & ".pdf")
            If folder <> "-" Then filepath = folder & "\" & filepath
        End If
        Return filepath
    End Function
    ''' <summary>
    ''' Exports one transport: an .xml when extxmls is on and a .pdf from exml.buildTransportPDF
    ''' when extpdfs is on; both need file_XML. No ZIP is handled, so the second path of the nine
    ''' returned strings is always empty, and only the XML download sets "ok".
    ''' </summary>
    Public Function export_tr(tr As oTr, Optional sy As oSy = Nothing, Optional folder As String = "") As String()
        Dim isAuto = False
        If IsNothing(sy) Then
            sy = mySet
            isAuto = True
        End If
        Dim outputExp As String = "fără fișier"
        Dim export1_path As String = ""
        Dim export2_path As String = ""
        Dim export3_path As String = ""
        Dim childpath As String = ""
        Dim basepath As String = filepath_tr(tr, sy, folder)
        Try
            Dim myFile_directory = Path.GetDirectoryName(basepath & ".pdf")
            If Not Directory.Exists(myFile_directory) Then Directory.CreateDirectory(myFile_directory)
            Dim bucket As New GridFSBucket(db)
            If tr.file_XML <> Object0 Then
                If sy.extxmls Then
                    childpath = basepath & ".xml"
                    Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                        bucket.DownloadToStream(tr.file_XML, stream)
                        stream.Close()
                        outputExp = "ok"
                        export1_path = childpath
                    End Using
                End If
                If sy.extpdfs Then
                    Dim e As exml = New exml(tr.file_XML, db)
                    e.myTr = tr
                    childpath = basepath & ".pdf"
                    e.buildTransportPDF(childpath)
                    export3_path = childpath
                End If
            End If
        Catch ex As Exception
            outputExp = ex.Message & " (" & childpath & ")"
        End Try
        If outputExp <> "ok" AndAlso isAuto Then
            Dim log As New oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "Transporturi",
                                        .cui = tr.cui, .des = "Eroare export " & outputExp, .usn = myUsername}
            db.GetCollection(Of oLg)("lg").InsertOne(log)
        End If
        Return {tr.firma, tr.cui, tr.tr_data.toRomanianTime().ToString("yyyy-MM-dd"), tr.vehicul, tr.recip_uit, export1_path, export2_path, export3_path, outputExp}
    End Function

    ''' <summary>
    ''' Builds the SPV base path from sy.formspvf. There is no {DEC} token; {IDD} is anafId and
    ''' {DES} is the details text after str_firma.
    ''' </summary>
    Public Function filepath_sp(sp As oSp, sy As oSy, Optional folder As String = "") As String
        Dim myDetalii As String = str_firma(sp.detalii)
        Dim myAli As String = ""
        ' Details are cut to 30 characters, so a 45-character value keeps its first 30.
        If myDetalii.Length > 30 Then myDetalii = myDetalii.Substring(0, 30)
        Dim filepath = sy.ie_folder
        If Not filepath.EndsWith("\") Then filepath += "\"
        If sy.formspvf.Length > 2 AndAlso (sy.formspvf.Substring(1, 2) = ":\" Or sy.formspvf.Substring(0, 2) = "\\") Then filepath = ""
        If sy.formspvf.Contains("{ALI}") Then
            Dim cfdata = db.GetCollection(Of oCf)("cf").Find(Builders(Of oCf).Filter.Eq(Of Long)("_id", sp.cui)).FirstOrDefault
            If Not IsNothing(cfdata) Then
                myAli = cfdata.ali
            End If
        End If
        filepath += sy.formspvf.Replace("{NUM}", str_firma(sp.firma)).Replace("{ALI}", myAli).Replace("{CIF}", sp.cui.ToString).Replace("{LUA}", sp.data.toRomanianTime().ToString("yyyy.MM")).Replace("{DAT}", sp.data.toRomanianTime().ToString("yyyy-MM-dd")).Replace("{AAAA}", sp.data.toRomanianTime().ToString("yyyy")).Replace("{LL}", sp.data.toRomanianTime().ToString("MM")).Replace("{IDD}", CStr(sp.anafId)).Replace("{TIP}", sp.tip).Replace("{DES}", myDetalii).Replace("{UID}", sp._id.ToString())
        If folder <> "" Then
            filepath = Path.GetFileNameWithoutExtension(filepath & ".pdf")
            If folder <> "-" Then filepath = folder & "\" & filepath
        End If
        Return filepath
    End Function
    ''' <summary>
    ''' Exports one SPV message: the stored PDF plus a .spv JSON file beside it, both written only
    ''' when extpdfs is on and a PDF id is set. Returns seven values: firma, cui, date, details,
    ''' anafId, PDF path and status.
    ''' </summary>
    Public Function export_sp(sp As oSp, Optional sy As oSy = Nothing, Optional folder As String = "") As String()
        Dim isAuto = False
        If IsNothing(sy) Then
            sy = mySet
            isAuto = True
        End If
        Dim outputExp As String = "fără fișier"
        Dim export1_path As String = ""
        Dim childpath As String = ""
        Dim basepath As String = filepath_sp(sp, sy, folder)
        Try
            Dim myFile_directory = Path.GetDirectoryName(basepath & ".pdf")
            If Not Directory.Exists(myFile_directory) Then Directory.CreateDirectory(myFile_directory)
            Dim bucket As New GridFSBucket(db)
            If sy.extpdfs AndAlso sp.file_PDF <> Object0 Then
                childpath = basepath & ".pdf"
                Using stream As New FileStream(childpath, FileMode.Create, FileAccess.Write)
                    bucket.DownloadToStream(sp.file_PDF, stream)
                    stream.Close()
                    ' "ok" is set before the .spv file is written; if that write throws, the catch
                    ' replaces the status with the error message.
                    outputExp = "ok"
                    export1_path = childpath
                End Using
                childpath = basepath & ".spv"
                ' The JSON is joined by hand. Only detalii and tip go through
                ' JavaScriptStringEncode; the other fields are inserted unchanged, and data_creare
                ' always carries a 00:00:00 time.
                System.IO.File.WriteAllText(childpath, "{""id"": """ & sp.anafId & """,""detalii"":""" & System.Web.HttpUtility.JavaScriptStringEncode(sp.detalii) & """,""cif"":""" & sp.cui & """,""data_creare"":""" & sp.data.toRomanianTime.ToString("dd.MM.yyyy") & " 00:00:00" & """,""id_solicitare"":""" & sp.solicitare & """,""tip"":""" & System.Web.HttpUtility.JavaScriptStringEncode(sp.tip) & """}")
            End If
        Catch ex As Exception
            outputExp = ex.Message & " (" & childpath & ")"
        End Try
        If outputExp <> "ok" AndAlso isAuto Then
            Dim log As New oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "SPV",
                                        .cui = sp.cui, .des = "Eroare export " & outputExp, .usn = myUsername}
            db.GetCollection(Of oLg)("lg").InsertOne(log)
        End If
        Return {sp.firma, sp.cui, sp.data.toRomanianTime().ToString("yyyy-MM-dd"), sp.detalii, sp.anafId, export1_path, outputExp}
    End Function

    ''' <summary>
    ''' Returns the text between the first occurrence of inainte and the next occurrence of dupa
    ''' after it, or "" if either is missing. For example, s "x[ab]c[d]" with inainte "[" and dupa
    ''' "]" gives "ab". The search for dupa starts after inainte, so it cannot match inside inainte.
    ''' </summary>
    Public Function valueintre(s As String, inainte As String, dupa As String) As String
        Dim s1 As String = ""
        Dim poz1 As Integer = s.IndexOf(inainte)
        Dim srest As String
        If poz1 < 0 Then Return ""
        srest = s.Substring(poz1 + inainte.Length)
        poz1 = srest.IndexOf(dupa)
        If poz1 < 0 Then Return ""
        s1 = srest.Substring(0, poz1)
        Return s1
    End Function

    ''' <summary>
    ''' Removes every non-digit, so "RO-12a3" becomes "123" and an input with no digits gives "".
    ''' </summary>
    Private Function onlynum(s As String)
        Return Regex.Replace(s, "[^\d]", "")
    End Function

    ''' <summary>
    ''' Copies an object by serializing it with DataContractSerializer into memory and reading it
    ''' back, so the type and its members must be serializable by data contract. A null input
    ''' returns Nothing.
    ''' </summary>
    Public Function DeepClone(Of T)(ByRef orig As T) As T
        Dim ret As T = Nothing
        If Object.ReferenceEquals(orig, Nothing) Then Return ret

        ' Uses the runtime type so that derived objects keep their type. The True argument
        ' preserves object references, so shared references and cycles survive the copy.
        ' Integer.MaxValue removes the limit on object count.
        Dim serializer As New System.Runtime.Serialization.DataContractSerializer(orig.GetType(), Nothing, Integer.MaxValue, False, True, Nothing)
        Using memoryStream As New System.IO.MemoryStream()
            serializer.WriteObject(memoryStream, orig)
            ' The stream is rewound before reading; otherwise ReadObject would start at the end of
            ' the written data.
            memoryStream.Seek(0, System.IO.SeekOrigin.Begin)
            ret = CType(serializer.ReadObject(memoryStream), T)
        End Using
        Return ret
    End Function

    ''' <summary>
    ''' Converts to whole seconds after the constant tick offset, rounding down. 15,000,000 ticks
    ''' past the offset is 1.5 s, which gives 1; 5,000,000 ticks before it is -0.5 s, which gives
    ''' -1. DateTime.Kind is ignored, so the input should be UTC to round-trip with timedt.
    ''' </summary>
    Public Function timest(d As DateTime) As Long
        Return Long.Parse(Math.Floor((d.Ticks - 621355968000000000) / TimeSpan.TicksPerSecond))
    End Function
    ''' <summary>
    ''' The inverse of timest, returning a DateTime marked UTC. The sub-second part dropped by
    ''' timest is not recovered.
    ''' </summary>
    Public Function timedt(s As Long) As DateTime
        Return New DateTime(s * TimeSpan.TicksPerSecond + 621355968000000000, DateTimeKind.Utc)
    End Function
End Class
