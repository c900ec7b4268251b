' Two background-worker steps over the MongoDB collections de, fa, tr, sp, cf, em and et.
' bgt_analysenew runs analyse_de, analyse_fa, analyse_tr and analyse_sp on records with stare_tip
' 0 and writes each one back. For de it also merges a newly analysed record into an older matching
' record that lacks the same file, then deletes the absorbed records. bgt_denumirifirme gathers
' the cui of records whose firma is "?", flags those records "?*", resolves names in batches
' through get_tva, and writes each found name into cf and all six record collections.
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Driver.GridFS
Imports SharpCompress
Imports iTextSharp.text.pdf
Imports System.ComponentModel
Imports SharpCompress.Readers
Partial Public Class proces

    ''' <summary>
    ''' Only the de loop checks bgt.CancellationPending, so fa, tr and sp are still processed after
    ''' a cancel.
    ''' </summary>
    Private Sub bgt_analysenew()
        bgt.ReportProgress(0, New Object() {0, "Analiză fișiere noi"})
        Dim tcon = db.GetCollection(Of oDe)("de")

        Dim cfcon = db.GetCollection(Of oCf)("cf")

        ' Takes de records with stare_tip 0 whose time_start is at or before the current UTC time;
        ' later ones wait for a later run. ToList fixes the set before the loop, so writes inside
        ' it do not change which records are visited.
        Dim gasitede = tcon.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Lte(Function(x) x.time_start, Date.Now.ToUniversalTime), Builders(Of oDe).Filter.Eq(Function(x) x.stare_tip, 0))).ToList()
        Dim tde As String = Date.Today.ToString("yyyy.MM")
        ' Collects ids for one DeleteMany after the loop: records merged into an older one, and
        ' records whose stare_text starts with "»".
        Dim itemsde As New List(Of ObjectId)
        For Each reg In gasitede
            analyse_de(reg)
            ' A record left at stare_tip 10 skips this write and the merge search, but it still
            ' reaches the "»" test and the final write.
            If reg.stare_tip <> 10 Then
                tcon.ReplaceOne(Builders(Of oDe).Filter.Eq(Function(x) x._id, reg._id), reg)

                ' A record with a receipt file is matched to one with the same cui, tip, luna and
                ' rect that has no receipt yet. amef must also match unless tip is "F4109"; since
                ' tip already equals reg.tip, the Or then holds for any amef.
                If reg.file_recip <> Object0 Then
                    Dim preg As oDe = tcon.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq(Function(x) x.file_recip, Object0),
            Builders(Of oDe).Filter.Eq(Function(x) x.cui, reg.cui),
            Builders(Of oDe).Filter.Eq(Function(x) x.tip, reg.tip),
            Builders(Of oDe).Filter.Eq(Function(x) x.luna, reg.luna),
            Builders(Of oDe).Filter.Eq(Function(x) x.rect, reg.rect),
            Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq(Function(x) x.tip, "F4109"),
                                                      Builders(Of oDe).Filter.Eq(Function(x) x.amef, reg.amef)))).FirstOrDefault()
                    If Not IsNothing(preg) Then
                        preg.recip_id = reg.recip_id
                        preg.recip_data = reg.recip_data
                        preg.file_recip = reg.file_recip
                        preg.stare_tip = reg.stare_tip
                        preg.stare_text = reg.stare_text
                        itemsde.Add(reg._id)
                        ' From here on reg is the older record, so the export, the "»" test and
                        ' the final ReplaceOne all act on it, and the new record is only queued
                        ' for deletion.
                        reg = preg
                        ' Export runs only when mySet.autoexpf is on.
                        If mySet.autoexpf Then
                            export_de(reg, Nothing, "")
                        End If

                    End If
                ElseIf reg.file_PDF <> Object0 Then
                    ' Same matching as the receipt case, but for a record with a PDF merged into
                    ' one that has no PDF yet.
                    Dim preg As oDe = tcon.Find(Builders(Of oDe).Filter.And(Builders(Of oDe).Filter.Eq(Function(x) x.file_PDF, Object0),
            Builders(Of oDe).Filter.Eq(Function(x) x.cui, reg.cui),
            Builders(Of oDe).Filter.Eq(Function(x) x.tip, reg.tip),
            Builders(Of oDe).Filter.Eq(Function(x) x.luna, reg.luna),
            Builders(Of oDe).Filter.Eq(Function(x) x.rect, reg.rect),
            Builders(Of oDe).Filter.Or(Builders(Of oDe).Filter.Eq(Function(x) x.tip, "F4109"),
                                                      Builders(Of oDe).Filter.Eq(Function(x) x.amef, reg.amef)))).FirstOrDefault()
                    If Not IsNothing(preg) Then
                        ' Only file fields, amef, plati, soft and filename move over; unlike the
                        ' receipt merge, the older record keeps its own stare_tip and stare_text.
                        preg.file_PDF = reg.file_PDF
                        preg.file_XFA = reg.file_XFA
                        preg.file_XML = reg.file_XML
                        preg.file_hash = reg.file_hash
                        preg.file_ZIP = reg.file_ZIP
                        preg.amef = reg.amef
                        preg.plati = reg.plati
                        preg.soft = reg.soft
                        preg.filename = reg.filename
                        itemsde.Add(reg._id)
                        reg = preg
                        If mySet.autoexpf Then
                            export_de(reg, Nothing, "")
                        End If

                    End If
                End If
            End If
            ' Tested after any merge, so the id queued is that of the record reg now points to.
            If reg.stare_text.StartsWith("»") Then itemsde.Add(reg._id)
            ' After a merge this saves the older record with the moved fields; otherwise it
            ' repeats the earlier write, or is the only write when stare_tip is 10.
            tcon.ReplaceOne(Builders(Of oDe).Filter.Eq(Function(x) x._id, reg._id), reg)
            ' Ids gathered before a cancel are still deleted below.
            If bgt.CancellationPending Then Exit For
        Next
        If itemsde.Count > 0 Then tcon.DeleteMany(Builders(Of oDe).Filter.In(Function(x) x._id, itemsde))

        Dim gasitefa As oFa
        Dim fcon = db.GetCollection(Of oFa)("fa")
        ' The And wraps a single condition, so only stare_tip 0 is checked; unlike de, there is no
        ' time_start limit.
        Dim filter = Builders(Of oFa).Filter.And(Builders(Of oFa).Filter.Eq(Function(x) x.stare_tip, 0))
        Dim fii = fcon.Find(filter).ToList

        For Each gasitefa In fii
            ' fa, tr and sp records are analysed and written back in place, with no merging or
            ' deletion.
            analyse_fa(gasitefa)
            fcon.ReplaceOne(Builders(Of oFa).Filter.Eq(Function(x) x._id, gasitefa._id), gasitefa)


        Next

        Dim gasitetr As oTr
        Dim trcon = db.GetCollection(Of oTr)("tr")
        Dim filtertr = Builders(Of oTr).Filter.And(Builders(Of oTr).Filter.Eq(Function(x) x.stare_tip, 0))
        Dim trgasit = trcon.Find(filtertr).ToList

        For Each gasitetr In trgasit
            analyse_tr(gasitetr)
            trcon.ReplaceOne(Builders(Of oTr).Filter.Eq(Function(x) x._id, gasitetr._id), gasitetr)


        Next


        Dim gasitesp As oSp
        Dim spcon = db.GetCollection(Of oSp)("sp")
        Dim filtersp = Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Eq(Function(x) x.stare_tip, 0))
        Dim spi = spcon.Find(filtersp).ToList

        For Each gasitesp In spi
            analyse_sp(gasitesp)
            spcon.ReplaceOne(Builders(Of oSp).Filter.Eq(Function(x) x._id, gasitesp._id), gasitesp)

        Next

    End Sub
    ''' <summary>
    ''' Collects the cui of every record whose firma is "?", then writes each name the lookup finds
    ''' to every record carrying that cui.
    ''' </summary>
    Private Sub bgt_denumirifirme()
        bgt.ReportProgress(0, New Object() {0, "Returnare denumiri firme"})
        Dim gasitede As oDe
        Dim dclean As New Dictionary(Of Long, oCf)
        Dim dconn = db.GetCollection(Of oCf)("cf")
        ' The cf record with _id -1 is the template for each entry; a new oCf stands in when it is
        ' absent. Forcing firma to "?" lets the last loop pick out entries that got no answer.
        Dim firm = dconn.Find(Builders(Of oCf).Filter.Eq(Function(x) x._id, -1)).FirstOrDefault
        If IsNothing(firm) Then
            firm = New oCf
        End If
        firm.firma = "?"
        Dim tcon = db.GetCollection(Of oDe)("de")
        Dim filter = Builders(Of oDe).Filter.Eq(Function(x) x.firma, "?")
        Dim dei = tcon.Find(filter).ToList

        For Each gasitede In dei
            ' dclean is keyed by cui, so a cui seen in several records or collections gives one
            ' entry.
            If Not dclean.ContainsKey(gasitede.cui) Then
                Dim c = DeepClone(firm)
                c._id = gasitede.cui
                dclean.Add(c._id, c)
            End If
        Next
        ' Records are flagged "?*" right after their scan, so a later run does not pick them up
        ' again even if no name is found.
        tcon.UpdateMany(Builders(Of oDe).Filter.Eq(Function(x) x.firma, "?"), Builders(Of oDe).Update.Set(Function(x) x.firma, "?*"))


        Dim gasitesp As oSp
        Dim spcon = db.GetCollection(Of oSp)("sp")
        Dim filtersp = Builders(Of oSp).Filter.Eq(Function(x) x.firma, "?")
        Dim spgasit = spcon.Find(filtersp).ToList

        For Each gasitesp In spgasit
            If Not dclean.ContainsKey(gasitesp.cui) Then
                Dim c = DeepClone(firm)
                c._id = gasitesp.cui
                dclean.Add(c._id, c)
            End If
        Next
        spcon.UpdateMany(Builders(Of oSp).Filter.Eq(Function(x) x.firma, "?"), Builders(Of oSp).Update.Set(Function(x) x.firma, "?*"))


        Dim gasitefa As oFa
        Dim fcon = db.GetCollection(Of oFa)("fa")
        Dim filter1 = Builders(Of oFa).Filter.Eq(Function(x) x.firma, "?")
        Dim fii = fcon.Find(filter1).ToList

        For Each gasitefa In fii
            If Not dclean.ContainsKey(gasitefa.cui) Then
                Dim c = DeepClone(firm)
                c._id = gasitefa.cui
                dclean.Add(c._id, c)
            End If
        Next
        fcon.UpdateMany(Builders(Of oFa).Filter.Eq(Function(x) x.firma, "?"), Builders(Of oFa).Update.Set(Function(x) x.firma, "?*"))

        Dim trcon = db.GetCollection(Of oTr)("tr")
        Dim filter1tr = Builders(Of oTr).Filter.Eq(Function(x) x.firma, "?")
        Dim fiitr = trcon.Find(filter1tr).ToList
        For Each gasiter In fiitr
            If Not dclean.ContainsKey(gasiter.cui) Then
                Dim c = DeepClone(firm)
                c._id = gasiter.cui
                dclean.Add(c._id, c)
            End If
        Next
        trcon.UpdateMany(Builders(Of oTr).Filter.Eq(Function(x) x.firma, "?"), Builders(Of oTr).Update.Set(Function(x) x.firma, "?*"))
        Dim rez As oCf
        ' For cf the key is the record's own _id.
        Dim cfi = dconn.Find(Builders(Of oCf).Filter.Eq(Function(x) x.firma, "?")).ToList()
        For Each rez In cfi
            If Not dclean.ContainsKey(rez._id) Then
                Dim c = DeepClone(firm)
                c._id = rez._id
                dclean.Add(c._id, c)
            End If
        Next
        dconn.UpdateMany(Builders(Of oCf).Filter.Eq(Function(x) x.firma, "?"), Builders(Of oCf).Update.Set(Function(x) x.firma, "?*"))
        Dim gasiteet As oEt
        Dim etcon = db.GetCollection(Of oEt)("et")
        Dim gasiteem As oEm
        Dim emcon = db.GetCollection(Of oEm)("em")
        If dclean.Count > 0 Then
            Dim liste As String = ""
            Dim tds = Date.Today.ToString("yyyy-MM-dd")
            Dim cntcui As Integer = 0

            Dim calist As New List(Of String)
            For Each kvp In dclean
                ' Keys of 1e12 or more are not looked up; they get "CNP " plus the number as
                ' firma, so they pass the "?" test further down.
                If kvp.Key < 1.0E+12 Then
                    cntcui += 1
                    ' Each key adds a JSON object with the cui and today's date plus a comma, and
                    ' each 100 keys close a batch. 250 lookup keys give batches of 100, 100 and
                    ' 50; the last is added after the loop because cntcui is then 50.
                    liste &= "{""cui"":" & kvp.Key.ToString & ",""data"":""" & tds & """}" & ","
                    If cntcui = 100 Then
                        calist.Add(liste)
                        cntcui = 0
                        liste = ""
                    End If
                Else
                    kvp.Value.firma = "CNP " & kvp.Key.ToString
                End If
            Next
            If cntcui > 0 Then calist.Add(liste)
            For Each le In calist
                ' Drops the trailing comma of the batch.
                le = le.Substring(0, le.Length - 1)
                Dim res = get_tva(le, True, True)
                ' Only a reply starting with { and ending with } is parsed; otherwise every cui in
                ' that batch stays unresolved.
                If res.StartsWith("{") AndAlso res.EndsWith("}") Then
                    Dim rezultat = (New System.Web.Script.Serialization.JavaScriptSerializer()).Deserialize(Of Object)(res)
                    ' The result is used late-bound as a dictionary; each item of found is
                    ' converted with j2cf and replaces a dclean entry only if that cui was
                    ' requested.
                    If rezultat.containskey("found") AndAlso (DirectCast(rezultat("found"), Collections.ICollection).Count > 0) Then
                        For Each fou In rezultat("found")
                            Dim rfirma = j2cf(fou)
                            If dclean.ContainsKey(rfirma._id) Then
                                dclean(rfirma._id) = rfirma
                            End If
                        Next
                    End If
                End If
            Next
            For Each ocampan In dclean
                ' Entries still at "?" got no answer, so nothing is written for them and their
                ' records stay "?*".
                If ocampan.Value.firma <> "?" Then
                    Dim uncui = ocampan.Key
                    Dim denfirma = ocampan.Value.firma
                    ' An existing cf record gets the new name; regcom, grupa, trez and caen are
                    ' taken only when non-empty or non-zero, and cp and tiptva only along with a
                    ' non-empty adresa.
                    Dim rez2 = dconn.Find(Builders(Of oCf).Filter.Eq(Function(x) x._id, uncui)).FirstOrDefault
                    If Not IsNothing(rez2) Then
                        rez2.firma = denfirma
                        If ocampan.Value.regcom <> "" Then rez2.regcom = ocampan.Value.regcom
                        If ocampan.Value.adresa <> "" Then
                            rez2.adresa = ocampan.Value.adresa
                            If ocampan.Value.cp <> "" Then rez2.cp = ocampan.Value.cp
                            rez2.tiptva = ocampan.Value.tiptva
                        End If
                        If ocampan.Value.grupa <> "" Then rez2.grupa = ocampan.Value.grupa
                        If ocampan.Value.trez <> "" Then rez2.trez = ocampan.Value.trez
                        If ocampan.Value.caen <> 0 Then rez2.caen = ocampan.Value.caen
                        dconn.ReplaceOne(Builders(Of oCf).Filter.Eq(Function(x) x._id, rez2._id), rez2)
                    Else
                        ' A cui unknown to cf is inserted as the lookup entry itself, stamped with
                        ' myUsername.
                        ocampan.Value.usn = myUsername
                        dconn.InsertOne(ocampan.Value)
                    End If
                    ' The name goes to every record with this cui in de, fa, tr, sp, em and et,
                    ' not only to those flagged "?*".
                    tcon.UpdateMany(Builders(Of oDe).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oDe).Update.Set(Function(x) x.firma, denfirma))
                    fcon.UpdateMany(Builders(Of oFa).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oFa).Update.Set(Function(x) x.firma, denfirma))
                    trcon.UpdateMany(Builders(Of oTr).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oTr).Update.Set(Function(x) x.firma, denfirma))
                    spcon.UpdateMany(Builders(Of oSp).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oSp).Update.Set(Function(x) x.firma, denfirma))
                    emcon.UpdateMany(Builders(Of oEm).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oEm).Update.Set(Function(x) x.firma, denfirma))
                    etcon.UpdateMany(Builders(Of oEt).Filter.Eq(Function(x) x.cui, uncui), Builders(Of oEt).Update.Set(Function(x) x.firma, denfirma))
                End If
            Next
        End If
    End Sub
End Class
