' Deletes stored records together with their GridFS files and writes a log entry for each
' deletion; it also resolves export folders, copies a record into a matching form and gathers
' IBANs from stored files. Each *_sterge method removes the attached files first, then the record
' by _id, then inserts an oLg with tip 21 into "lg", so a log entry exists only if the record
' delete did not throw. Failed GridFS deletions are caught and ignored, so a missing file never
' blocks removing the record. getIBANs reads the newest matching XML and PDF from GridFS and
' parses them independently.
Imports IO = System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports System.Xml
Imports iTextSharp.text.pdf

Partial Public Class proces

#Region "outfolder - locatia exportului"
    ''' <summary>
    ''' The result always ends with a backslash. A configured tfolder wins only if it is non-empty
    ''' and exists on disk; otherwise the desktop or the temp folder under AppData is used,
    ''' depending on the flag.
    ''' </summary>
    Public Function outfolder(Optional desktop As Boolean = False) As String
        If mySet.tfolder <> "" AndAlso IO.Directory.Exists(mySet.tfolder) Then
            outfolder = mySet.tfolder & "\"
        Else
            If desktop Then
                outfolder = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\"
            Else
                outfolder = AppData & "temp\"
            End If
        End If
    End Function
#End Region

#Region "Sterge"
    Public Sub decl_sterge(myDe As oDe)
        Dim myColl As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        Dim bucket As New GridFSBucket(db)
        ' Only file ids different from Object0 are deleted; each delete has its own Try, so one
        ' failure does not stop the rest.
        If myDe.file_PDF <> Object0 Then
            Try
                bucket.Delete(myDe.file_PDF)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_edit <> Object0 Then
            Try
                bucket.Delete(myDe.file_edit)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_XFA <> Object0 Then
            Try
                bucket.Delete(myDe.file_XFA)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_XML <> Object0 Then
            Try
                bucket.Delete(myDe.file_XML)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_ZIP <> Object0 Then
            Try
                bucket.Delete(myDe.file_ZIP)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_recip <> Object0 Then
            Try
                bucket.Delete(myDe.file_recip)
            Catch ex As Exception
            End Try
        End If
        If myDe.file_vtva <> Object0 Then
            Try
                bucket.Delete(myDe.file_vtva)
            Catch ex As Exception
            End Try
        End If
        ' For A4200, amef must split into exactly three parts: nui, then the first and last zet.
        ' For example, "123_5_9" removes rz entries for this cui with nui 123, zet from 5 to 9
        ' inclusive and recip_id 0. A parse error is swallowed by the Try.
        If myDe.tip = "A4200" AndAlso myDe.amef.Split("_"c).Length = 3 Then
            Dim vals As String() = myDe.amef.Split("_"c)
            Dim myCollR = db.GetCollection(Of oRz)("rz")
            Try
                myCollR.DeleteMany(Builders(Of oRz).Filter.And(Builders(Of oRz).Filter.Eq(Function(f) f.cui, myDe.cui), Builders(Of oRz).Filter.Eq(Function(f) f.nui, Long.Parse(vals(0))), Builders(Of oRz).Filter.Gte(Function(f) f.zet, Integer.Parse(vals(1))), Builders(Of oRz).Filter.Lte(Function(f) f.zet, Integer.Parse(vals(2))), Builders(Of oRz).Filter.Eq(Function(f) f.recip_id, 0L)))
            Catch ex As Exception
            End Try
        End If
        ' The record is deleted only after its files, so a file id is never left without a record
        ' that points to it.
        myColl.DeleteOne(Builders(Of oDe).Filter.Eq(Function(f) f._id, myDe._id))
        Dim myLg As New oLg
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "Declarații"
        myLg.tip = 21
        myLg.cui = myDe.cui
        ' The log text combines tip, luna and the state text, because the record itself is gone
        ' after this point.
        myLg.des = "Șters " & myDe.tip & "/" & myDe.luna & " " & myDe.stare_text
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)
    End Sub

    Public Sub fa_sterge(myFa As oFa)
        Dim myColl As IMongoCollection(Of oFa) = db.GetCollection(Of oFa)("fa")
        Dim bucket As New GridFSBucket(db)

        If myFa.file_XML <> Object0 Then
            Try
                bucket.Delete(myFa.file_XML)
            Catch ex As Exception
            End Try
        End If
        If myFa.file_ZIP <> Object0 Then
            Try
                bucket.Delete(myFa.file_ZIP)
            Catch ex As Exception
            End Try
        End If
        myColl.DeleteOne(Builders(Of oFa).Filter.Eq(Function(f) f._id, myFa._id))
        Dim myLg As New oLg
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "Facturi"
        myLg.tip = 21
        myLg.cui = myFa.cui
        ' fact_data is converted to Romanian time before formatting, so the logged date matches
        ' the local calendar day.
        myLg.des = "Șters " & myFa.fact_id & "/" & myFa.fact_data.toRomanianTime.ToString("yyyy-MM-dd") & " " & myFa.stare_text
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)

        ' Activities that pointed at this invoice are unlinked: factura_id goes back to Object0
        ' and the state returns to "Finalizată, de facturat" with stare_tip 21. This makes them
        ' eligible for invoicing again.
        db.GetCollection(Of oAc)("ac").UpdateMany(Builders(Of oAc).Filter.Eq(Function(f) f.factura_id, myFa._id), Builders(Of oAc).Update.Set(Function(f) f.factura_id, Object0).Set(Function(f) f.stare_text, "Finalizată, de facturat").Set(Function(f) f.stare_tip, 21))
    End Sub

    Public Sub tr_sterge(myTr As oTr)
        Dim myColl As IMongoCollection(Of oTr) = db.GetCollection(Of oTr)("tr")
        Dim bucket As New GridFSBucket(db)
        If myTr.file_XML <> Object0 Then
            Try
                bucket.Delete(myTr.file_XML)
            Catch ex As Exception
            End Try
        End If
        myColl.DeleteOne(Builders(Of oTr).Filter.Eq(Function(f) f._id, myTr._id))
        Dim myLg As New oLg
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "Transporturi"
        myLg.tip = 21
        myLg.cui = myTr.cui
        myLg.des = "Șters " & myTr.recip_uit & "/" & myTr.tr_data.toRomanianTime.ToString("yyyy-MM-dd") & " " & myTr.stare_text
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)
    End Sub

    ''' <summary>
    ''' delatt = False keeps the attachment in GridFS, so another record can still refer to it.
    ''' </summary>
    Public Sub spv_sterge(mySp As oSp, Optional delatt As Boolean = True)
        Dim myColl As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
        Dim bucket As New GridFSBucket(db)
        If mySp.file_PDF <> Object0 Then
            Try
                bucket.Delete(mySp.file_PDF)
            Catch ex As Exception
            End Try
        End If
        If delatt Then
            If mySp.file_att <> Object0 Then
                Try
                    bucket.Delete(mySp.file_att)
                Catch ex As Exception
                End Try
            End If
        End If
        myColl.DeleteOne(Builders(Of oSp).Filter.Eq(Function(f) f._id, mySp._id))
        Dim myLg As New oLg
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "SPV"
        myLg.tip = 21
        myLg.cui = mySp.cui
        myLg.des = "Șters " & mySp.anafId & "/" & mySp.data.toRomanianTime.ToString("yyyy-MM-dd") & " " & mySp.stare_text
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)
    End Sub

    Public Sub ac_sterge(myAc As oAc)
        Dim myColl As IMongoCollection(Of oAc) = db.GetCollection(Of oAc)("ac")
        Dim bucket As New GridFSBucket(db)
        If myAc.file_sol <> Object0 Then
            Try
                bucket.Delete(myAc.file_sol)
            Catch ex As Exception
            End Try
        End If
        If myAc.file_ras <> Object0 Then
            Try
                bucket.Delete(myAc.file_ras)
            Catch ex As Exception
            End Try
        End If
        myColl.DeleteOne(Builders(Of oAc).Filter.Eq(Function(f) f._id, myAc._id))
        Dim myLg As New oLg
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "Activități"
        myLg.tip = 21
        myLg.cui = myAc.cui
        ' Unlike the other deletions, data_init is converted with ToLocalTime, not toRomanianTime.
        myLg.des = "Șters " & myAc.activitate & "/" & myAc.data_init.ToLocalTime.ToString("yyyy-MM-dd") & " " & myAc.stare_text
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)
    End Sub

    ''' <summary>
    ''' cf records have no GridFS files. The log's cui is the record's own _id.
    ''' </summary>
    Public Sub cf_sterge(myCf As oCf)
        db.GetCollection(Of oCf)("cf").DeleteOne(Builders(Of oCf).Filter.Eq(Function(f) f._id, myCf._id))
        Dim myLg As New oLg()
        myLg._id = ObjectId.GenerateNewId()
        myLg.data = Date.Now
        myLg.cat = "Firme"
        myLg.tip = 21
        myLg.cui = myCf._id
        myLg.des = "Șters " & myCf.firma
        myLg.usn = myUsername
        db.GetCollection(Of oLg)("lg").InsertOne(myLg)
    End Sub
#End Region

    ''' <summary>
    ''' Maps the record type to its form group, picks the first form in formulare whose period
    ''' covers myDe.luna, and opens it through formular with the record attached for copying. If no
    ''' form matches, it reports the problem.
    ''' </summary>
    Public Sub decl_copy(myDe As oDe)
        Dim myColl As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        Dim myTip As String = myDe.tip
        Dim ok1 As Boolean = False
        ' Several S types share one form definition, so they are collapsed to a group key before
        ' matching oform.tip.
        If {"S1002", "S1003", "S1004", "S1005"}.Contains(myTip) Then
            myTip = "S-SC"
        ElseIf {"S1014", "S1015"}.Contains(myTip) Then
            myTip = "S-ONG"
        ElseIf {"S1027", "S1050"}.Contains(myTip) Then
            myTip = "S-SEM"
        ElseIf {"S1120", "S1121", "S1122"}.Contains(myTip) Then
            myTip = "SFI"
        End If
        For Each oform As oFo In formulare
            If oform.tip = myTip Then
                Dim sPer As String = oform.per
                ' per may be a single period, a range "a-b", or an open range ending in "+". "+"
                ' becomes "-2999.12", so "2020.07+" turns into "2020.07-2999.12".
                sPer = sPer.Replace("+", "-2999.12")
                ' A single period becomes a range with itself. For example, "2019" becomes
                ' "2019-2019".
                If sPer.IndexOf("-") = -1 Then
                    sPer = sPer & "-" & sPer
                End If
                Dim arrPer = sPer.Split("-"c)
                ' A bare year is widened to a whole year: "2019-2019" becomes "2019.01" to
                ' "2019.12".
                If arrPer(0).Length = 4 Then arrPer(0) &= ".01"
                If arrPer(1).Length = 4 Then arrPer(1) &= ".12"
                ' This is a string comparison. It orders periods correctly only while luna and the
                ' bounds share the same "yyyy.MM" layout.
                If arrPer(0) <= myDe.luna AndAlso myDe.luna <= arrPer(1) Then
                    ok1 = True
                    Dim newForm As New oFormular
                    newForm.copyDe = myDe
                    newForm.formId = oform
                    formular(newForm)
                    ' The first matching form wins; later forms of the same tip are not
                    ' considered.
                    Exit For
                End If
            End If
        Next
        If Not ok1 Then
            probleme("Nu există formular PDF de acest tip")
        End If
    End Sub

    ''' <summary>
    ''' Returns "S1014" or "S1015" for the listed types and leaves any other type unchanged.
    ''' </summary>
    Public Function tipcorect(tip As String) As String
        Select Case tip
            Case "S1016", "S1062", "S1064", "S1066", "S1068"
                Return "S1014"
            Case "S1017", "S1063", "S1065", "S1067", "S1069"
                Return "S1015"
            Case Else
                Return tip
        End Select
    End Function

    ''' <summary>
    ''' Returns IBANs from the newest declaration XML and the newest account-statement PDF of this
    ''' cui. Either source may add nothing; errors in one source do not affect the other.
    ''' </summary>
    Public Function getIBANs(cui As String) As List(Of String)
        getIBANs = New List(Of String)
        Dim strIBAN As String = ""
        Dim tipdecl As String = "D300"
        ' A 13-character cui selects D212 instead of D300. cui must be numeric text, because CLng
        ' below throws otherwise.
        If cui.Length = 13 Then tipdecl = "D212"

        Dim myColl As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        ' Sorting by _id descending picks the most recently created matching record.
        Dim oDe As oDe = myColl.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Ne(Function(f) f.file_XML, Object0), Builders(Of oDe).Filter.Eq(Function(f) f.cui, CLng(cui)), Builders(Of oDe).Filter.Eq(Function(f) f.tip, tipdecl))).Sort(Builders(Of oDe).Sort.Descending(Function(s) s._id)).FirstOrDefault
        If Not IsNothing(oDe) Then
            Try
                Dim bucket As New GridFSBucket(db)
                Dim str As New IO.MemoryStream
                bucket.DownloadToStream(oDe.file_XML, str)
                Dim xmlDoc As New XmlDocument
                str.Position = 0
                xmlDoc.Load(str)
                Dim xmlRoot As XmlNode = xmlDoc.DocumentElement
                Select Case tipdecl
                    Case "D300"
                        ' D300 reads attribute "cont" directly, so a missing attribute throws and
                        ' is caught. D212 checks cont_bancar for Nothing first.
                        strIBAN = xmlRoot.Attributes("cont").Value
                    Case "D212"
                        If Not IsNothing(xmlRoot.Attributes("cont_bancar")) Then
                            strIBAN = xmlRoot.Attributes("cont_bancar").Value
                        End If
                End Select
                ' Only 24-character values are kept from the declaration. A D212 without
                ' cont_bancar leaves strIBAN empty and adds nothing.
                If strIBAN.Length = 24 Then getIBANs.Add(strIBAN)
            Catch ex As Exception
            End Try
        End If

        Dim mySp As oSp = db.GetCollection(Of oSp)("sp").Find(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Ne(Function(f) f.file_PDF, Object0), Builders(Of oSp).Filter.Eq(Function(f) f.cui, CLng(cui)), Builders(Of oSp).Filter.Eq(Function(f) f.tip, "EXTRAS DE CONT"))).Sort(Builders(Of oSp).Sort.Descending(Function(s) s._id)).FirstOrDefault
        If Not IsNothing(mySp) Then
            Try
                Dim bucket As New GridFSBucket(db)
                Dim str As New IO.MemoryStream
                bucket.DownloadToStream(mySp.file_PDF, str)
                Dim reader As New PdfReader(str.ToArray)
                Dim sXml As String = extract_xml(reader)
                ' A result from extract_xml that begins with "!" is not parsed.
                If Not sXml.StartsWith("!") Then
                    Dim xmlDoc As New XmlDocument
                    xmlDoc.LoadXml(sXml)
                    'pt fiecare element cont_ext se preia codul IBAN
                    For Each xmlNod In xmlDoc.SelectNodes("/extras/cont_ext")
                        ' Each cont_ext contributes the Cod_IBAN of its first cont child. These
                        ' values are added without the length check, so duplicates of the
                        ' declaration IBAN can appear.
                        strIBAN = xmlNod.SelectNodes("cont").Item(0).Attributes("Cod_IBAN").Value
                        getIBANs.Add(strIBAN)
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
    End Function

End Class
