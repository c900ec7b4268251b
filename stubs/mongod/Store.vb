' Stand-in for the MongoDB server: databases and collections held in memory and persisted as one
' append-only log per collection, <dbpath>/<database>/<collection>.bson. Each record is a BSON
' document: {p: document} stores (or replaces, by _id) a document, {d: _id} deletes one,
' {i: index spec} records an index. The log is replayed and compacted when the server starts.
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization

Public Class Coll
    Public Docs As New List(Of BsonDocument)   ' natural (insertion) order
    Public ById As New Dictionary(Of BsonValue, BsonDocument)
    Public Indexes As New List(Of BsonDocument)
    Public FilePath As String
    Private log As FileStream

    Sub New(fileName As String)
        FilePath = fileName
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Dim n = 0
        If File.Exists(fileName) Then
            For Each r In Store.ReadDocs(fileName)
                n += 1
                If r.Contains("p") Then
                    Dim d = r("p").AsBsonDocument
                    Dim old As BsonDocument = Nothing
                    If ById.TryGetValue(d("_id"), old) Then
                        old.Clear()
                        old.AddRange(d.Elements)
                    Else
                        ById(d("_id")) = d
                        Docs.Add(d)
                    End If
                ElseIf r.Contains("d") Then
                    ById.Remove(r("d"))
                ElseIf r.Contains("i") Then
                    Indexes.Add(r("i").AsBsonDocument)
                End If
            Next
            Docs = Docs.Where(Function(d) ById.ContainsKey(d("_id")) AndAlso ById(d("_id")) Is d).ToList()
        End If
        If n <> Docs.Count + Indexes.Count Then ' compact
            Dim tmp = fileName & ".tmp"
            Using f = File.Create(tmp)
                For Each i In Indexes
                    Store.WriteDoc(f, New BsonDocument("i", i))
                Next
                For Each d In Docs
                    Store.WriteDoc(f, New BsonDocument("p", d))
                Next
            End Using
            File.Replace(tmp, fileName, Nothing)
        End If
        log = New FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.Read)
    End Sub

    Private Sub Append(rec As BsonDocument)
        Store.WriteDoc(log, rec)
        log.Flush()
    End Sub

    Sub Insert(d As BsonDocument)
        ' Only _id uniqueness is checked: index specs from AddIndex are just recorded, so a unique
        ' index is not enforced here as it is in MongoDB.
        If ById.ContainsKey(d("_id")) Then Throw New CmdError(11000, "DuplicateKey", "E11000 duplicate key error index: _id_ dup key: { _id: " & d("_id").ToString() & " }")
        ById(d("_id")) = d
        Docs.Add(d)
        Append(New BsonDocument("p", d))
    End Sub

    ' Replaces the content of a stored document in place (it keeps its _id and position).
    Sub Replace(old As BsonDocument, nw As BsonDocument)
        old.Clear()
        old.AddRange(nw.Elements)
        Append(New BsonDocument("p", old))
    End Sub

    Sub Remove(docs As List(Of BsonDocument))
        Dim ids As New HashSet(Of BsonValue)
        For Each d In docs
            ids.Add(d("_id"))
            ById.Remove(d("_id"))
            Append(New BsonDocument("d", d("_id")))
        Next
        Me.Docs.RemoveAll(Function(d) ids.Contains(d("_id")))
    End Sub

    ''' <summary>
    ''' The spec is stored and replayed but builds nothing; Query.Filter still scans Docs.
    ''' </summary>
    Sub AddIndex(spec As BsonDocument)
        Indexes.Add(spec)
        Append(New BsonDocument("i", spec))
    End Sub

    Sub Delete()
        log.Close()
        File.Delete(FilePath)
    End Sub
End Class

Public Module Store
    Public Root As String
    Public Dbs As New Dictionary(Of String, Dictionary(Of String, Coll))

    Sub Load(dbpath As String)
        Root = Path.GetFullPath(dbpath)
        Directory.CreateDirectory(Root)
        For Each dbDir In Directory.GetDirectories(Root)
            For Each f In Directory.GetFiles(dbDir, "*.bson")
                GetColl(Path.GetFileName(dbDir), Path.GetFileNameWithoutExtension(f), True)
            Next
        Next
    End Sub

    Function GetColl(db As String, name As String, create As Boolean) As Coll
        Dim cs As Dictionary(Of String, Coll) = Nothing
        If Not Dbs.TryGetValue(db, cs) Then
            If Not create Then Return Nothing
            cs = New Dictionary(Of String, Coll)
            Dbs(db) = cs
        End If
        Dim c As Coll = Nothing
        If Not cs.TryGetValue(name, c) AndAlso create Then
            c = New Coll(Path.Combine(Root, db, name & ".bson"))
            cs(name) = c
        End If
        Return c
    End Function

    Function DropColl(db As String, name As String) As Boolean
        Dim c = GetColl(db, name, False)
        If c Is Nothing Then Return False
        c.Delete()
        Dbs(db).Remove(name)
        Return True
    End Function

    Sub DropDb(db As String)
        If Not Dbs.ContainsKey(db) Then Return
        For Each name In Dbs(db).Keys.ToList()
            DropColl(db, name)
        Next
        Dbs.Remove(db)
    End Sub

    ' Reads a file of concatenated BSON documents (a truncated last one is ignored).
    Iterator Function ReadDocs(fileName As String) As IEnumerable(Of BsonDocument)
        Using s = File.OpenRead(fileName)
            Dim lb(3) As Byte
            While s.Read(lb, 0, 4) = 4
                Dim len = BitConverter.ToInt32(lb, 0)
                Dim b(len - 1) As Byte
                Array.Copy(lb, b, 4)
                If s.Read(b, 4, len - 4) <> len - 4 Then Exit While
                Yield BsonSerializer.Deserialize(Of BsonDocument)(b)
            End While
        End Using
    End Function

    Sub WriteDoc(s As Stream, d As BsonDocument)
        Dim b = d.ToBson()
        s.Write(b, 0, b.Length)
    End Sub
End Module
