' Runs on a background worker to refresh the program's local reference data and database state
' before use. It first pulls server documents listed in su.xml. It then downloads a remote
' versions XML and fetches any changed jar, config and declaration files, tracking their versions
' in dist/config/versiuniCurente.txt. Next it reloads the in-memory lookup tables from
' tab-separated text files in AppData and loads exchange rates. Finally it seeds default MongoDB
' records and message templates, drops stale tokens and pulls future retry timestamps back. Each
' step reads files written by the steps before it, so the download steps must run before the table
' loads.
Imports System.ComponentModel
Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS
Imports MailKit
Imports iTextSharp.text.pdf

Partial Public Class proces

    ''' <summary>
    ''' DoWork handler, so it runs off the UI thread; it reports the outcome of the versions
    ''' download only through the "dk" entry it adds to tts.
    ''' </summary>
    Private Sub updatedocs_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim xDoc As XmlDocument
        Dim xNod As XmlNode
        Dim xLst As XmlNodeList
        ' su.xml lists, per element, the server timestamp of each document; that value is handed
        ' to srvupdate_doc together with the server path and the local target path.
        Dim path As String = AppData + "su.xml"
        Dim data As String = ""

        If File.Exists(path) Then
            xDoc = New XmlDocument
            ' Any exception in this block, including a missing belrilix/dist node, silently ends
            ' the su.xml pass; files updated before the failure stay updated and the method
            ' carries on below.
            Try
                xDoc.Load(path)

                xNod = xDoc.SelectSingleNode("/belrilix/f150")
                If Not IsNothing(xNod) Then
                    ' Each optional element maps one server file to one AppData file. The local
                    ' name can differ from the server name, as for arr.txt saved as arr.reg.
                    srvupdate_doc("doc/f150.pdf", AppData + "f150.pdf", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/arr")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/arr.txt", AppData + "arr.reg", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/mfpcer")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/mfpcer.txt", AppData + "mfp.cer", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/onrc_coduri")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/onrc_coduri.txt", AppData + "onrc_coduri.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/swift")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/swift.txt", AppData + "swift.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/trez")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/trez.txt", AppData + "trez.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/trez_coduri")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/trez_coduri.txt", AppData + "trez_coduri.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/trez_obl")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/trez_obl.txt", AppData + "trez_obl.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/caen_coduri")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/caen_coduri.txt", AppData + "caen_coduri.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/decl_coduri")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/decl_coduri.txt", AppData + "decl_coduri.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/tran_tipop")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/tran_tipop.txt", AppData + "tran_tipop.txt", xNod.InnerText)
                End If

                xNod = xDoc.SelectSingleNode("/belrilix/forms")
                If Not IsNothing(xNod) Then
                    srvupdate_doc("doc/forms.txt", AppData + "forms.txt", xNod.InnerText)
                End If

                ' Every child of dist names a file relative to the server's dist folder; its dt
                ' attribute carries the timestamp passed to srvupdate_doc.
                xLst = xDoc.SelectSingleNode("belrilix/dist").ChildNodes
                For Each xNod In xLst
                    Dim path_dist As String = "dist/" + xNod.InnerText.ToString
                    ' The server path uses forward slashes, so they are switched to backslashes
                    ' before joining with AppData. For example, "lib/x.jar" becomes
                    ' AppData\dist\lib\x.jar.
                    Dim local_dist As String = System.IO.Path.Combine(AppData, path_dist.Replace("/", "\"))
                    srvupdate_doc(path_dist, local_dist, xNod.Attributes("dt").Value)
                Next
            Catch ex As Exception
            End Try
        End If

        ' Maps each declaration name to its {J version, P version} pair. The special key "_" holds
        ' a one-element array with the integrator version.
        Dim crtVers As New SortedDictionary(Of String, String())
        path = AppData + "dist/config/versiuniCurente.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            ' The file's first line is the integrator version. Each later line is NAME;J;P, and
            ' any "#" is stripped and the text upper-cased. If a name appears twice, only its
            ' first line is kept.
            Dim ln1 As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
            crtVers.Add("_", {ln1(0)})
            For i = 1 To ln1.Length - 1
                Dim ln As String() = ln1(i).Replace("#", "").ToUpper.Split(";")
                If Not crtVers.ContainsKey(ln(0)) Then
                    crtVers.Add(ln(0), {ln(1), ln(2)})
                End If
            Next
        End If

        ' Captured before the download and stored under "dk" only when the versions XML parses, so
        ' callers can tell when reference data was last refreshed.
        Dim dt_srvCert As DateTime = DateTime.Now

        Dim dnl As New accesswebpage With {
            .metoda = "GET",
            .url = "https://static.anaf.ro/static/10/Anaf/update5/versiuni.xml"
           }
        If dnl.go Then
            xDoc = New XmlDocument
            Try
                xDoc.LoadXml(dnl.raspuns)
                tts.Add("dk", dt_srvCert)

                xNod = xDoc.SelectSingleNode("/versiuni/integrator/versiune")
                If Not IsNothing(xNod) Then
                    ' Defaulting to "0" means a first run with no versions file differs from any
                    ' real version, so every integrator file is downloaded.
                    If Not crtVers.ContainsKey("_") Then crtVers.Add("_", {"0"})
                    Dim crt_dk As String = xNod.InnerText
                    ' rez stays True only while every download attempted in the loop returns an
                    ' empty string, which the code treats as success.
                    Dim rez As Boolean = True

                    ' The node name picks the local subfolder. iJars and sJars go to dist\lib\,
                    ' zJars and dJars go straight into dist\, and cFisiere goes to dist\config\.
                    For Each tipF As String In {"iJars", "sJars", "zJars", "dJars", "cFisiere"}
                        xLst = xDoc.SelectSingleNode("/versiuni/integrator/" + tipF).ChildNodes
                        Dim prefix As String = "lib\"
                        If tipF = "zJars" OrElse tipF = "dJars" Then
                            prefix = ""
                        ElseIf tipF = "cFisiere" Then
                            prefix = "config\"
                        End If

                        For Each xNode In xLst
                            ' A file is fetched when the integrator version changed or when its
                            ' local copy is missing, so deleted files are restored even without a
                            ' version change.
                            If crtVers("_")(0) <> crt_dk Or
                                    Not File.Exists(AppData + "dist\" + prefix + System.IO.Path.GetFileName(xNode.InnerText)) Then
                                rez = rez AndAlso dukupdate_doc(xNode.InnerText, AppData + "dist\" + prefix, System.IO.Path.GetFileName(xNode.InnerText)) = ""
                            End If
                        Next
                    Next

                    ' The stored integrator version advances only if all attempted downloads
                    ' succeeded, so a partial failure makes the next run compare against the old
                    ' version and retry.
                    If rez Then
                        crtVers("_")(0) = crt_dk
                    End If
                End If

                ' Each child element of declaratii is one declaration, keyed by its upper-cased
                ' element name. A new name starts with empty versions, so both of its files are
                ' fetched.
                xLst = xDoc.SelectSingleNode("/versiuni/declaratii").ChildNodes
                For Each xNod In xLst
                    Dim nume As String = xNod.Name.ToString.ToUpper
                    If Not crtVers.ContainsKey(nume) Then crtVers.Add(nume, {"", ""})

                    Dim vTr As String = xNod.SelectSingleNode("versiuneJ").InnerText.ToString
                    ' The J and P files are tracked separately. Each stored version is updated
                    ' only after its own download succeeds, so a failed one is retried on the next
                    ' run.
                    If crtVers(nume)(0) <> vTr Then
                        Dim jUrl As String = xNod.SelectSingleNode("JURL").InnerText.ToString
                        ' An empty file name is passed here, unlike the integrator loop.
                        If dukupdate_doc(jUrl, AppData + "dist\lib\", "") = "" Then crtVers(nume)(0) = vTr
                    End If

                    vTr = xNod.SelectSingleNode("versiuneP").InnerText.ToString
                    If crtVers(nume)(1) <> vTr Then
                        Dim pUrl As String = xNod.SelectSingleNode("PURL").InnerText.ToString
                        If dukupdate_doc(pUrl, AppData + "dist\lib\", "") = "" Then crtVers(nume)(1) = vTr
                    End If

                Next

                ' Rebuilds the versions file in the same layout it is read in: the "_" entry as a
                ' bare version line, and every other entry as NAME;J;P. path still points at
                ' versiuniCurente.txt here.
                data = ""
                For Each pair In crtVers
                    If pair.Key = "_" Then
                        data = data + pair.Value(0) + Environment.NewLine
                    Else
                        data = data + pair.Key + ";" + pair.Value(0) + ";" + pair.Value(1) + Environment.NewLine
                    End If
                Next

                ' The file is rewritten only when the download and parsing reached this point; on
                ' any failure the previous file is left untouched.
                File.WriteAllText(path, data)
            Catch ex As Exception
                tts.Add("dk", False)
            End Try
        Else
            tts.Add("dk", False)
        End If

        path = AppData + "forms.txt"
        If File.Exists(path) Then
            ' formulare is cleared only when forms.txt exists, so a missing file leaves the
            ' previous list in place. The other tables below are cleared first and stay empty
            ' instead.
            formulare.Clear()
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                ' The columns are type, period, URL, row and xf. The file name is built from the
                ' first two, so type D112 and period 01 give "D112_01.pdf". CInt and CLng throw on
                ' a malformed row.
                Dim frm As New oFo With {
                    .file = flds(0) + "_" + flds(1) + ".pdf",
                    .tip = flds(0),
                    .per = flds(1),
                    .url = flds(2),
                    .row = CInt(flds(3)),
                    .xf = CLng(flds(4))
                }
                formulare.Add(frm)
            Next
        End If

        trez_id.Clear()
        path = AppData + "trez.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                ' The columns are id, name, county, comma-separated locations and group. The id in
                ' column 0 becomes the dictionary key.
                Dim frm As New oTrz With {
                    .nume = flds(1),
                    .jud = flds(2),
                    .gr = CInt(flds(4))
                }
                frm.locs.AddRange(flds(3).Split(","))

                trez_id.Add(flds(0), frm)
            Next
        End If

        trez_cdb.Clear()
        path = AppData + "trez_coduri.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                ' Names are capped at 58 characters. A 70-character name keeps only its first 58
                ' characters, and shorter names are kept whole.
                If flds(1).Length > 58 Then flds(1) = flds(1).Substring(0, 58)
                trez_cdb.Add(flds(0), flds(1))
            Next
        End If

        trez_obl.Clear()
        path = AppData + "trez_obl.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                ' The columns are key, code, IBAN and description, stored as one oObl per key.
                Dim frm As New oObl With {
                    .cod = flds(1),
                    .iban = flds(2),
                    .des = flds(3)
                }
                trez_obl.Add(flds(0), frm)
            Next
        End If

        swift_id.Clear()
        path = AppData + "swift.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                swift_id.Add(flds(0), flds(1))
            Next
        End If

        onrc_cod.Clear()
        path = AppData + "onrc_coduri.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                onrc_cod.Add(flds(0), flds(1))
            Next
        End If

        caen_cdb.Clear()
        path = Form1.pr.AppData + "caen_coduri.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                caen_cdb.Add(flds(0), flds(1))
            Next
        End If

        decl_cdb.Clear()
        path = Form1.pr.AppData + "decl_coduri.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                decl_cdb.Add(flds(0), flds(1))
            Next
        End If

        tran_tipop.Clear()
        path = Form1.pr.AppData + "tran_tipop.txt"
        If File.Exists(path) Then
            data = File.ReadAllText(path)
            Dim lns As String() = data.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

            For i = 0 To lns.Length - 1
                Dim flds As String() = lns(i).Split(vbTab)
                ' The operation-type key is converted with CInt, so the first column must be
                ' numeric.
                tran_tipop.Add(CInt(flds(0)), flds(1))
            Next
        End If

        path = AppData + "nbrfxrates.xml"
        cursvalutar.Clear()
        ' RON is seeded as 1 before parsing, so the base currency is always present even when the
        ' rates file is missing or fails to parse.
        cursvalutar.Add("RON", 1)
        If File.Exists(path) Then
            Try
                Dim xmlDok As New XmlDocument
                xmlDok.Load(path)
                ' The rates XML uses a default namespace. XPath cannot match unprefixed names in
                ' it, so the document element's namespace is bound to the "ns" prefix.
                Dim ns As New XmlNamespaceManager(xmlDok.NameTable)
                ns.AddNamespace("ns", xmlDok.DocumentElement.NamespaceURI)
                Dim xll As XmlNodeList = xmlDok.SelectNodes("/ns:DataSet/ns:Body/ns:Cube/ns:Rate", ns)
                For Each xln In xll
                    ' The value is parsed with the invariant culture because the file uses "." as
                    ' the decimal mark. A quoted rate is divided by its multiplier, so 3.10
                    ' with multiplier 100 is stored as 0.0310.
                    Dim curs As Decimal = Decimal.Parse(xln.InnerText, Globalization.CultureInfo.InvariantCulture) /
                        If(Not IsNothing(xln.Attributes("multiplier")), Integer.Parse(xln.Attributes("multiplier").Value), 1)
                    cursvalutar.Add(CStr(xln.Attributes("currency").Value), curs)
                Next
            Catch ex As Exception

            End Try
        End If

        Dim ddCF As IMongoCollection(Of oCf) = db.GetCollection(Of oCf)("cf")
        Dim ddUP As IMongoCollection(Of oUp) = db.GetCollection(Of oUp)("up")
        Dim ddDE As IMongoCollection(Of oDe) = db.GetCollection(Of oDe)("de")
        Dim ddSP As IMongoCollection(Of oSp) = db.GetCollection(Of oSp)("sp")
        Dim ddEM As IMongoCollection(Of oEm) = db.GetCollection(Of oEm)("em")
        Dim ddET As IMongoCollection(Of oEt) = db.GetCollection(Of oEt)("et")
        Dim mid_fld As String

        ' Ensures one tracking document exists in "up" for each of these ids. Later code calls
        ' ReplaceOne on "st" and "db", which finds nothing to replace unless the document already
        ' exists.
        For Each mid_fld In {"db", "nn", "de", "fa", "fv", "tr", "tv", "sp", "sv", "cf", "em", "et", "st", "gf"}
            If ddUP.CountDocuments(Builders(Of oUp).Filter.Eq(Of String)("_id", mid_fld)) = 0 Then
                ddUP.InsertOne(New oUp With {._id = mid_fld})
            End If
        Next

        Dim lr As New List(Of String)
        Dim update_mySet As Boolean = False
        ' Tokens whose expiry is more than three days in the past are gathered first and removed
        ' afterwards, because removing entries from a dictionary while enumerating it throws.
        For Each tok In mySet.tokens
            If tok.Value.expira < DateTime.UtcNow.AddDays(-3) Then
                lr.Add(tok.Key)
            End If
        Next
        If lr.Count > 0 Then
            update_mySet = True
            For Each tok In lr
                mySet.tokens.Remove(tok)
            Next
        End If
        ' Every certificate key gets a titular entry. Existing entries are left as they are, and
        ' any addition marks the settings for saving.
        For Each crt In myCerts
            If Not mySet.titulari.ContainsKey(crt.Key) Then
                mySet.titulari.Add(crt.Key, New oTitular)
                update_mySet = True
            End If
        Next

        ' Guarantees a company record with id -1 named "(IMPLICIT)" exists.
        If ddCF.CountDocuments(Builders(Of oCf).Filter.Eq(Of Int64)("_id", -1)) = 0 Then
            ddCF.InsertOne(New oCf With {._id = -1, .firma = "(IMPLICIT)"})
        End If

        Dim msg_cats As New List(Of String)
        ' The count taken before seeding lets the code below detect whether any template was added
        ' and whether the settings need saving.
        Dim msg_count As Integer = mySet.htmsg.Count
        For Each msg In mySet.htmsg
            If Not msg_cats.Contains(msg.Value.cat) Then
                msg_cats.Add((msg.Value.cat))
            End If
        Next
        ' A default template is added only when no existing template has this category. Templates
        ' the user edited, or added under the same category, are therefore never overwritten.
        If Not msg_cats.Contains("Email declarații") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email declarații",
                .imp = True,
                .nume = "Declarații",
                .subject = "Declarații",
                .message = "<p>Bună ziua,<p><p>Atașat sunt declarațiile / recipisele de la {FIRMA} pentru perioada {LUNA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email plăți") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email plăți",
                .imp = True,
                .nume = "Plăți",
                .subject = "Plăți",
                .message = "<p>Bună ziua,<p><p>Atașat sunt plățile aferente declarațiilor transmise pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email facturi") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email facturi",
                .imp = True,
                .nume = "Facturi",
                .subject = "Facturi",
                .message = "<p>Bună ziua,<p><p>Atașat sunt facturile {TIP} în RO e-Factura pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email facturi sumar") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email facturi sumar",
                .imp = True,
                .nume = "Facturi sumar",
                .subject = "Facturi sumar",
                .message = "<p>Bună ziua,<p><p>Următoarele facturi au fost încărcate în RO e-Factura pentru {FIRMA}:</p><p>{DESCRIERE}</p>"
                })
        End If
        If Not msg_cats.Contains("Email facturi erori") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email facturi erori",
                .imp = True,
                .nume = "Facturi erori",
                .subject = "Facturi erori",
                .message = "<p>Bună ziua,<p><p>Următoarele facturi nu au putut fi transmise în RO e-Factura pentru {FIRMA}:</p><p>{DESCRIERE}</p>"
                })
        End If
        If Not msg_cats.Contains("Email transporturi") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email transporturi",
                .imp = True,
                .nume = "Transporturi",
                .subject = "Transporturi",
                .message = "<p>Bună ziua,<p><p>Atașat sunt transporturile trimise în RO e-Transport pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email spv") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email spv",
                .imp = True,
                .nume = "SPV",
                .subject = "SPV",
                .message = "<p>Bună ziua,<p><p>Atașat sunt documentele primite în SPV pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email somații") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email somații",
                .imp = True,
                .nume = "Somații",
                .subject = "Somație",
                .message = "<p>Bună ziua,<p><p>Atașat sunt plățile aferente somației primite în SPV pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email decizii accesorii") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email decizii accesorii",
                .imp = True,
                .nume = "Decizii accesorii",
                .subject = "Decizie accesorii",
                .message = "<p>Bună ziua,<p><p>Atașat sunt plățile aferente deciziei de calcul accesorii primite în SPV pentru {FIRMA}.</p>"
                })
        End If
        If Not msg_cats.Contains("Email rapoarte") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email rapoarte",
                .imp = True,
                .nume = "Raport",
                .subject = "Raport",
                .message = "<p>Bună ziua,<p><p>Atașat este raportul.</p>"
                })
        End If
        If Not msg_cats.Contains("Email notificări") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email notificări",
                .imp = True,
                .nume = "Notificare",
                .subject = "Notificare",
                .message = "<p>Bună ziua,<p><p>Vă supunem atenției următoarele:</p>"
                })
        End If
        If Not msg_cats.Contains("Email solicitări") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email solicitări",
                .imp = True,
                .nume = "Solicitare",
                .subject = "Răspuns solicitare",
                .message = "<p>Bună ziua,<p><p>La solicitarea dvs. «{SOLICITARE}», vă oferim următorul răspuns:</p><p>{RASPUNS}</p>"
                })
        End If
        If Not msg_cats.Contains("Email reamintiri") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "Email reamintiri",
                .imp = True,
                .nume = "Reamintire",
                .subject = "Reamintire activitate",
                .message = "<p>Bună ziua,<p><p>Vă reamintim că activitatea «{ACTIVITATE}» aflată în sarcina dvs. nu a fost încă finalizată.</p>"
                })
        End If

        ' The SMS template keeps its text in subject and has no message body.
        If Not msg_cats.Contains("SMS plăți") Then
            mySet.htmsg.Add(ObjectId.GenerateNewId.ToString, New oHtm With {
                .cat = "SMS plăți",
                .imp = True,
                .nume = "Plăți",
                .subject = "Plati la ANAF pentru {CIF} = {SUM} RON"
                })
        End If
        ' The settings document with id 0 is written back only if templates were added, tokens
        ' removed or titulari added.
        If mySet.htmsg.Count <> msg_count Or update_mySet Then
            Dim ddSY As IMongoCollection(Of oSy) = db.GetCollection(Of oSy)("sy")
            ddSY.ReplaceOne(Builders(Of oSy).Filter.Eq(Of Integer)("_id", 0), mySet)
        End If

        ' Eq is an exact match, so only documents whose firma is literally "?*" are changed to
        ' "?", in each of these five collections.
        ddCF.UpdateMany(Builders(Of oCf).Filter.Eq(Of String)("firma", "?*"), Builders(Of oCf).Update.Set("firma", "?"))
        ddDE.UpdateMany(Builders(Of oDe).Filter.Eq(Of String)("firma", "?*"), Builders(Of oDe).Update.Set("firma", "?"))
        ddSP.UpdateMany(Builders(Of oSp).Filter.Eq(Of String)("firma", "?*"), Builders(Of oSp).Update.Set("firma", "?"))
        ddEM.UpdateMany(Builders(Of oEm).Filter.Eq(Of String)("firma", "?*"), Builders(Of oEm).Update.Set("firma", "?"))
        ddET.UpdateMany(Builders(Of oEt).Filter.Eq(Of String)("firma", "?*"), Builders(Of oEt).Update.Set("firma", "?"))

        ' A retry time later than now is set to one full interval in the past. For example, with
        ' INTERVAL_SPV at 30, a spv_try in the future becomes now minus 30 minutes.
        ddCF.UpdateMany(Builders(Of oCf).Filter.Gt(Of DateTime)("spv_try", DateTime.UtcNow),
                        Builders(Of oCf).Update.Set("spv_try", DateTime.UtcNow.AddMinutes(-INTERVAL_SPV)))
        ddCF.UpdateMany(Builders(Of oCf).Filter.Gt(Of DateTime)("efa_try", DateTime.UtcNow),
                        Builders(Of oCf).Update.Set("efa_try", DateTime.UtcNow.AddMinutes(-INTERVAL_EFA)))
        ddCF.UpdateMany(Builders(Of oCf).Filter.Gt(Of DateTime)("etr_try", DateTime.UtcNow),
                        Builders(Of oCf).Update.Set("etr_try", DateTime.UtcNow.AddMinutes(-INTERVAL_ETR)))

        ' su.xml is read a second time here to record the server status in the "st" tracking
        ' document, independently of the first pass.
        path = AppData + "su.xml"
        If File.Exists(path) Then
            xDoc = New XmlDocument
            Try
                xDoc.Load(path)

                Dim linforap As New oUp With {._id = "st", .stare_tip = 0, .data = DateTime.Now}
                xNod = xDoc.SelectSingleNode("/belrilix/st")
                If Not IsNothing(xNod) Then
                    ' Each child of st is appended as name=value followed by a comma, so
                    ' <a>1</a><b>2</b> yields "a=1,b=2,".
                    For Each xnds As XmlNode In xNod.ChildNodes
                        linforap.stare_text += xnds.Name + "=" + xnds.InnerText + ","
                    Next
                End If

                ' This replaces the whole "st" document, so stare_tip is reset to 0 and the
                ' timestamp is set to now on every run in which su.xml loads.
                ddUP.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "st"), linforap)
            Catch ex As Exception
            End Try
        End If

        Dim lup As oUp = ddUP.Find(Builders(Of oUp).Filter.Eq(Of String)("_id", "db")).FirstOrDefault()
        If IsNothing(lup) Then lup = New oUp
        ' The "db" date only moves forward. It becomes the executable's date in local time when
        ' the stored date is older, and is left alone otherwise.
        If lup.data < myExeDate.ToLocalTime Then
            lup.data = myExeDate.ToLocalTime
            ddUP.ReplaceOne(Builders(Of oUp).Filter.Eq(Of String)("_id", "db"), lup)
        End If

    End Sub

End Class
