' Stand-ins for mongodump and mongorestore (the same exe, see Program.vb), talking to the server
' through MongoDB.Driver. --username/--password/--authenticationDatabase are accepted and
' ignored (the stand-in server refuses every login and serves everyone without one).
'   mongodump --host=H --port=P --db=D --out=DIR   writes DIR/D/<collection>.bson
'   mongorestore --host=H --port=P [--drop] --dir=DIR   loads every DIR/<database>/<collection>.bson
' A .bson file holds the collection's documents one after the other, as real mongodump writes them.
Imports MongoDB.Bson
Imports MongoDB.Driver

Module Tools
    ' --name=value, --name value, or a bare --flag (value "").
    Function ParseArgs(a As List(Of String)) As Dictionary(Of String, String)
        Dim r As New Dictionary(Of String, String)
        Dim i = 0
        While i < a.Count
            If a(i).StartsWith("--") Then
                Dim s = a(i).Substring(2)
                Dim eq = s.IndexOf("="c)
                If eq >= 0 Then
                    r(s.Substring(0, eq)) = s.Substring(eq + 1)
                ElseIf i + 1 < a.Count AndAlso Not a(i + 1).StartsWith("--") Then
                    r(s) = a(i + 1)
                    i += 1
                Else
                    r(s) = ""
                End If
            End If
            i += 1
        End While
        Return r
    End Function

    Private Function Client(o As Dictionary(Of String, String)) As MongoClient
        Dim host = If(o.ContainsKey("host") AndAlso o("host") <> "", o("host"), "localhost")
        Dim port = If(o.ContainsKey("port") AndAlso o("port") <> "", o("port"), "27017")
        Return New MongoClient("mongodb://" & host & ":" & port)
    End Function

    Function Dump(o As Dictionary(Of String, String)) As Integer
        Try
            Dim db = Client(o).GetDatabase(o("db"))
            Dim dir = Path.Combine(If(o.ContainsKey("out"), o("out"), "dump"), o("db"))
            Directory.CreateDirectory(dir)
            For Each name In db.ListCollectionNames().ToList()
                Dim n = 0
                Using f = File.Create(Path.Combine(dir, name & ".bson"))
                    For Each d In db.GetCollection(Of BsonDocument)(name).Find(New BsonDocument).ToEnumerable()
                        Store.WriteDoc(f, d)
                        n += 1
                    Next
                End Using
                Console.WriteLine("done dumping " & o("db") & "." & name & " (" & n & " documents)")
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("mongodump: " & ex.Message)
            Return 1
        End Try
    End Function

    Function Restore(o As Dictionary(Of String, String)) As Integer
        Try
            Dim cli = Client(o)
            For Each dbDir In Directory.GetDirectories(If(o.ContainsKey("dir"), o("dir"), "dump"))
                Dim db = cli.GetDatabase(Path.GetFileName(dbDir))
                For Each f In Directory.GetFiles(dbDir, "*.bson")
                    Dim name = Path.GetFileNameWithoutExtension(f)
                    If o.ContainsKey("drop") Then db.DropCollection(name)
                    Dim docs = Store.ReadDocs(f).ToList()
                    If docs.Count > 0 Then db.GetCollection(Of BsonDocument)(name).InsertMany(docs)
                    Console.WriteLine("restored " & db.DatabaseNamespace.DatabaseName & "." & name & " (" & docs.Count & " documents)")
                Next
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("mongorestore: " & ex.Message)
            Return 1
        End Try
    End Function
End Module
