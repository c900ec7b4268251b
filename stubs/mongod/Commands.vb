' Stand-in for the MongoDB server: the database commands the driver sends for the programs
' (handshake, find/getMore, insert/update/delete, count, aggregate, indexes, GridFS, stats).
' Logins are always refused (code 18), so the programs fall back to connecting without one.
Imports MongoDB.Bson

Public Class CmdError
    Inherits Exception
    Public Code As Integer, CodeName As String
    Sub New(code As Integer, codeName As String, msg As String)
        MyBase.New(msg)
        Me.Code = code
        Me.CodeName = codeName
    End Sub
End Class

Public Module Commands
    Private ReadOnly Lck As New Object
    Private Class Cursor
        Public Ns As String, Docs As List(Of BsonDocument), Pos As Integer
    End Class
    ''' <summary>
    ''' Cursors stay here until they are exhausted or killed, and their ids count up from 1 for the
    ''' life of the process. mongod also closes cursors that are left idle past a timeout.
    ''' </summary>
    Private cursors As New Dictionary(Of Long, Cursor)
    Private lastCursorId As Long = 0
    Private Const MaxBatchBytes = 16000000

    ' Runs one command under the global lock and returns the serialized reply.
    Function Run(cmd As BsonDocument, connId As Integer) As Byte()
        ' One lock serializes every command on every connection, whereas mongod runs commands
        ' concurrently.
        SyncLock Lck
            Dim r As BsonDocument
            Try
                r = Exec(cmd, cmd.GetElement(0).Name, cmd.GetValue("$db", "admin").AsString, connId)
            Catch ex As CmdError
                r = New BsonDocument From {{"ok", 0.0}, {"errmsg", ex.Message}, {"code", ex.Code}, {"codeName", ex.CodeName}}
            Catch ex As Exception
                r = New BsonDocument From {{"ok", 0.0}, {"errmsg", ex.Message}, {"code", 8}, {"codeName", "UnknownError"}}
            End Try
            Return r.ToBson()
        End SyncLock
    End Function

    Private Function Ok() As BsonDocument
        Return New BsonDocument("ok", 1.0)
    End Function

    Private Function Exec(cmd As BsonDocument, name As String, db As String, connId As Integer) As BsonDocument
        Dim arg = cmd(0)
        Select Case name.ToLowerInvariant()
            Case "hello", "ismaster"
                Return New BsonDocument From {
                    {"helloOk", True}, {If(name = "hello", "isWritablePrimary", "ismaster"), True},
                    {"maxBsonObjectSize", 16777216}, {"maxMessageSizeBytes", 48000000}, {"maxWriteBatchSize", 100000},
                    {"localTime", New BsonDateTime(DateTime.UtcNow)}, {"logicalSessionTimeoutMinutes", 30},
                    {"connectionId", connId}, {"minWireVersion", 0}, {"maxWireVersion", 21}, {"readOnly", False}, {"ok", 1.0}}
            ' createUser and dropAllUsersFromDatabase only answer ok and store nothing, and
            ' usersInfo always lists no users.
            Case "ping", "endsessions", "createuser", "dropallusersfromdatabase"
                Return Ok()
            Case "buildinfo"
                ' buildInfo always reports version 7.0.0, and hello always reports wire versions 0
                ' to 21, whatever the caller.
                Return New BsonDocument From {{"version", "7.0.0"}, {"versionArray", New BsonArray From {7, 0, 0, 0}}, {"maxBsonObjectSize", 16777216}, {"ok", 1.0}}
            Case "usersinfo"
                Return New BsonDocument From {{"users", New BsonArray}, {"ok", 1.0}}
            Case "saslstart", "saslcontinue", "authenticate"
                Throw New CmdError(18, "AuthenticationFailed", "Authentication failed.")
            Case "dbstats"
                Dim size As Long = 0, objs As Long = 0, n = 0
                If Store.Dbs.ContainsKey(db) Then
                    For Each c In Store.Dbs(db).Values
                        n += 1
                        objs += c.Docs.Count
                        ' Both dataSize and storageSize are the sum of the collections' file
                        ' sizes. mongod reports the documents' data size separately from the
                        ' storage used.
                        size += New FileInfo(c.FilePath).Length
                    Next
                End If
                Return New BsonDocument From {{"db", db}, {"collections", n}, {"objects", objs}, {"dataSize", size}, {"storageSize", size}, {"ok", 1.0}}
            Case "listcollections"
                Dim infos As New List(Of BsonDocument)
                If Store.Dbs.ContainsKey(db) Then
                    For Each cn In Store.Dbs(db).Keys
                        infos.Add(New BsonDocument From {{"name", cn}, {"type", "collection"}, {"options", New BsonDocument},
                                  {"info", New BsonDocument("readOnly", False)}, {"idIndex", IdIndex()}})
                    Next
                End If
                Dim f = cmd.GetValue("filter", New BsonDocument).AsBsonDocument
                Return CursorReply(db & ".$cmd.listCollections", infos.Where(Function(d) Match(d, f)).ToList(), CursorBatch(cmd), False)
            Case "listindexes"
                Dim c = Store.GetColl(db, arg.AsString, False)
                If c Is Nothing Then Throw New CmdError(26, "NamespaceNotFound", "ns does not exist: " & db & "." & arg.AsString)
                Dim ix As New List(Of BsonDocument) From {IdIndex()}
                ix.AddRange(c.Indexes)
                Return CursorReply(db & ".$cmd.listIndexes." & arg.AsString, ix, CursorBatch(cmd), False)
            Case "createindexes"
                Dim isNew = Store.GetColl(db, arg.AsString, False) Is Nothing
                Dim c = Store.GetColl(db, arg.AsString, True)
                Dim before = c.Indexes.Count + 1
                For Each spec As BsonDocument In cmd("indexes").AsBsonArray
                    ' An index whose name already exists is skipped whatever its keys or options,
                    ' where mongod reports a conflict error if the specification differs. No index
                    ' is refused here for repeating an existing key under another name.
                    If spec("name").AsString <> "_id_" AndAlso Not c.Indexes.Any(Function(i) i("name") = spec("name")) Then
                        Dim s = New BsonDocument("v", 2)
                        s.AddRange(spec.Elements.Where(Function(e) e.Name <> "v"))
                        c.AddIndex(s)
                    End If
                Next
                Return New BsonDocument From {{"numIndexesBefore", before}, {"numIndexesAfter", c.Indexes.Count + 1}, {"createdCollectionAutomatically", isNew}, {"ok", 1.0}}
            Case "drop"
                Store.DropColl(db, arg.AsString)
                Return New BsonDocument From {{"ns", db & "." & arg.AsString}, {"ok", 1.0}}
            Case "dropdatabase"
                Store.DropDb(db)
                Return New BsonDocument From {{"dropped", db}, {"ok", 1.0}}
            Case "find"
                Dim docs = Filter(Store.GetColl(db, arg.AsString, False), cmd.GetValue("filter", New BsonDocument).AsBsonDocument)
                If cmd.Contains("sort") Then docs = SortDocs(docs, cmd("sort").AsBsonDocument)
                Dim limit = cmd.GetValue("limit", 0).ToInt32()
                docs = docs.Skip(cmd.GetValue("skip", 0).ToInt32()).ToList()
                If limit <> 0 Then docs = docs.Take(Math.Abs(limit)).ToList()
                If cmd.Contains("projection") Then
                    Dim p = cmd("projection").AsBsonDocument
                    docs = docs.Select(Function(d) Project(d, p)).ToList()
                End If
                Return CursorReply(db & "." & arg.AsString, docs, cmd.GetValue("batchSize", 101).ToInt32(), limit < 0 OrElse cmd.GetValue("singleBatch", False).ToBoolean())
            Case "getmore"
                Dim cur As Cursor = Nothing
                If Not cursors.TryGetValue(arg.ToInt64(), cur) Then Throw New CmdError(43, "CursorNotFound", "cursor id " & arg.ToInt64() & " not found")
                Dim batch = NextBatch(cur, cmd.GetValue("batchSize", 0).ToInt32())
                Dim id = arg.ToInt64()
                If cur.Pos >= cur.Docs.Count Then
                    cursors.Remove(id)
                    id = 0
                End If
                Return New BsonDocument From {{"cursor", New BsonDocument From {{"nextBatch", batch}, {"id", New BsonInt64(id)}, {"ns", cur.Ns}}}, {"ok", 1.0}}
            Case "killcursors"
                Dim ids = cmd("cursors").AsBsonArray
                For Each id In ids
                    cursors.Remove(id.ToInt64())
                Next
                ' Every id asked for is reported as killed, even one that held no cursor. mongod
                ' lists unknown ids under cursorsNotFound instead.
                Return New BsonDocument From {{"cursorsKilled", ids}, {"cursorsNotFound", New BsonArray}, {"cursorsAlive", New BsonArray}, {"cursorsUnknown", New BsonArray}, {"ok", 1.0}}
            Case "insert"
                Dim c = Store.GetColl(db, arg.AsString, True)
                Dim docs = cmd("documents").AsBsonArray
                Dim n = 0, errs As New BsonArray
                For i = 0 To docs.Count - 1
                    Dim d = docs(i).AsBsonDocument
                    If Not d.Contains("_id") Then d.InsertAt(0, New BsonElement("_id", ObjectId.GenerateNewId()))
                    Try
                        c.Insert(d)
                        n += 1
                    Catch ex As CmdError
                        errs.Add(New BsonDocument From {{"index", i}, {"code", ex.Code}, {"errmsg", ex.Message}})
                        If cmd.GetValue("ordered", True).ToBoolean() Then Exit For
                    End Try
                Next
                Return WriteReply(n, errs)
            Case "update"
                Dim c = Store.GetColl(db, arg.AsString, True)
                Dim upds = cmd("updates").AsBsonArray
                Dim n = 0, nMod = 0, errs As New BsonArray, ups As New BsonArray
                For i = 0 To upds.Count - 1
                    Dim u = upds(i).AsBsonDocument
                    Try
                        Dim q = u("q").AsBsonDocument, upd = u("u").AsBsonDocument
                        Dim hits = Filter(c, q)
                        If Not u.GetValue("multi", False).ToBoolean() Then hits = hits.Take(1).ToList()
                        For Each d In hits
                            Dim nd = ApplyUpdate(d, upd)
                            If Not nd.Equals(d) Then
                                c.Replace(d, nd)
                                nMod += 1
                            End If
                        Next
                        n += hits.Count
                        If hits.Count = 0 AndAlso u.GetValue("upsert", False).ToBoolean() Then
                            Dim seeded As New BsonDocument
                            Seed(q, seeded)
                            Dim nd = ApplyUpdate(seeded, upd)
                            Dim id = If(nd.Contains("_id"), nd("_id"), ObjectId.GenerateNewId())
                            nd.Remove("_id")
                            nd.InsertAt(0, New BsonElement("_id", id))
                            c.Insert(nd)
                            n += 1
                            ups.Add(New BsonDocument From {{"index", i}, {"_id", id}})
                        End If
                    Catch ex As CmdError
                        errs.Add(New BsonDocument From {{"index", i}, {"code", ex.Code}, {"errmsg", ex.Message}})
                        If cmd.GetValue("ordered", True).ToBoolean() Then Exit For
                    End Try
                Next
                Dim r = WriteReply(n, errs)
                r("nModified") = nMod
                If ups.Count > 0 Then r("upserted") = ups
                Return r
            Case "delete"
                Dim c = Store.GetColl(db, arg.AsString, False)
                Dim n = 0
                For Each dl As BsonDocument In cmd("deletes").AsBsonArray
                    Dim hits = Filter(c, dl("q").AsBsonDocument)
                    If dl.GetValue("limit", 0).ToInt32() = 1 Then hits = hits.Take(1).ToList()
                    If hits.Count > 0 Then c.Remove(hits)
                    n += hits.Count
                Next
                Return WriteReply(n, New BsonArray)
            Case "count"
                Dim q = cmd.GetValue("query", New BsonDocument)
                Dim n = Filter(Store.GetColl(db, arg.AsString, False), If(q.IsBsonDocument, q.AsBsonDocument, New BsonDocument)).Count
                n = Math.Max(0, n - cmd.GetValue("skip", 0).ToInt32())
                Dim lim = Math.Abs(cmd.GetValue("limit", 0).ToInt32())
                If lim > 0 Then n = Math.Min(n, lim)
                Return New BsonDocument From {{"n", n}, {"ok", 1.0}}
            Case "aggregate"
                Dim c = Store.GetColl(db, arg.ToString(), False)
                Dim docs = If(c Is Nothing, New List(Of BsonDocument), c.Docs.ToList())
                For Each st As BsonDocument In cmd("pipeline").AsBsonArray
                    Dim sv = st(0)
                    Select Case st.GetElement(0).Name
                        Case "$match" : docs = docs.Where(Function(d) Match(d, sv.AsBsonDocument)).ToList()
                        Case "$skip" : docs = docs.Skip(sv.ToInt32()).ToList()
                        Case "$limit" : docs = docs.Take(sv.ToInt32()).ToList()
                        Case "$sort" : docs = SortDocs(docs, sv.AsBsonDocument)
                        Case "$project" : docs = docs.Select(Function(d) Project(d, sv.AsBsonDocument)).ToList()
                        Case "$group" : docs = Group(docs, sv.AsBsonDocument)
                        Case "$count"
                            Dim cnt = docs.Count
                            docs = New List(Of BsonDocument)
                            If cnt > 0 Then docs.Add(New BsonDocument(sv.AsString, cnt))
                        ' Only these seven stages are run. Any other stage, such as $lookup or
                        ' $unwind, which mongod supports, fails here with 40324.
                        Case Else
                            Throw New CmdError(40324, "Location40324", "Unrecognized pipeline stage name: " & st.GetElement(0).Name)
                    End Select
                Next
                Return CursorReply(db & "." & arg.ToString(), docs, CursorBatch(cmd), False)
            Case Else
                Throw New CmdError(59, "CommandNotFound", "no such command: '" & name & "'")
        End Select
    End Function

    Private Function IdIndex() As BsonDocument
        Return New BsonDocument From {{"v", 2}, {"key", New BsonDocument("_id", 1)}, {"name", "_id_"}}
    End Function

    Private Function WriteReply(n As Integer, errs As BsonArray) As BsonDocument
        Dim r As New BsonDocument From {{"n", n}, {"ok", 1.0}}
        If errs.Count > 0 Then r("writeErrors") = errs
        Return r
    End Function

    Private Function CursorBatch(cmd As BsonDocument) As Integer
        Return cmd.GetValue("cursor", New BsonDocument).AsBsonDocument.GetValue("batchSize", 101).ToInt32()
    End Function

    ' The first batch; the rest stays in a cursor for getMore unless singleBatch.
    Private Function CursorReply(ns As String, docs As List(Of BsonDocument), batchSize As Integer, singleBatch As Boolean) As BsonDocument
        Dim cur As New Cursor With {.Ns = ns, .Docs = docs}
        Dim batch = NextBatch(cur, batchSize)
        Dim id As Long = 0
        If Not singleBatch AndAlso cur.Pos < docs.Count Then
            lastCursorId += 1
            id = lastCursorId
            cursors(id) = cur
        End If
        Return New BsonDocument From {{"cursor", New BsonDocument From {{"firstBatch", batch}, {"id", New BsonInt64(id)}, {"ns", ns}}}, {"ok", 1.0}}
    End Function

    ' Up to n documents (all when n = 0), and no more than about 16 MB.
    Private Function NextBatch(cur As Cursor, n As Integer) As BsonArray
        Dim arr As New BsonArray
        Dim bytes = 0
        While cur.Pos < cur.Docs.Count AndAlso (n <= 0 OrElse arr.Count < n)
            Dim size = cur.Docs(cur.Pos).ToBson().Length
            If arr.Count > 0 AndAlso bytes + size > MaxBatchBytes Then Exit While
            bytes += size
            arr.Add(cur.Docs(cur.Pos))
            cur.Pos += 1
        End While
        Return arr
    End Function

    ' $group with an _id expression and $sum accumulators (as CountDocuments sends it).
    Private Function Group(docs As List(Of BsonDocument), spec As BsonDocument) As List(Of BsonDocument)
        Dim res As New List(Of BsonDocument)
        For Each d In docs
            Dim key = Eval(d, spec("_id"))
            Dim g = res.FirstOrDefault(Function(x) Rank(x("_id")) = Rank(key) AndAlso Cmp(x("_id"), key) = 0)
            If g Is Nothing Then
                g = New BsonDocument("_id", key)
                res.Add(g)
            End If
            For Each el In spec
                If el.Name = "_id" Then Continue For
                Dim acc = el.Value.AsBsonDocument.GetElement(0)
                ' Only the $sum accumulator is accepted. mongod also has $avg, $min, $max, $push
                ' and others.
                If acc.Name <> "$sum" Then Throw New CmdError(15952, "Location15952", "unknown group operator '" & acc.Name & "'")
                Dim v = Eval(d, acc.Value)
                Dim t = g.GetValue(el.Name, 0)
                If Not v.IsNumeric Then v = 0
                If (t.IsInt32 OrElse t.IsInt64) AndAlso (v.IsInt32 OrElse v.IsInt64) Then
                    Dim s = t.ToInt64() + v.ToInt64()
                    ' Whole-number totals go back to Int32 whenever they fit, even after an Int64
                    ' was added: 3 as Int64 plus 4 as Int32 gives Int32 7 here. mongod keeps a
                    ' long total once a long has been summed.
                    g(el.Name) = If(s >= Integer.MinValue AndAlso s <= Integer.MaxValue, New BsonInt32(CInt(s)), New BsonInt64(s))
                Else
                    g(el.Name) = t.ToDouble() + v.ToDouble()
                End If
            Next
        Next
        Return res
    End Function

    ' An aggregation expression: "$path", a document of expressions, or a constant.
    Private Function Eval(d As BsonDocument, e As BsonValue) As BsonValue
        If e.IsString AndAlso e.AsString.StartsWith("$") Then Return First(d, e.AsString.Substring(1))
        If e.IsBsonDocument AndAlso Not IsOps(e) Then
            Dim r As New BsonDocument
            For Each el In e.AsBsonDocument
                r(el.Name) = Eval(d, el.Value)
            Next
            Return r
        End If
        Return e
    End Function
End Module
