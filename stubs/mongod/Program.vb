' Stand-in for the MongoDB server (mongod): entry point, TCP listener and wire protocol
' (OP_MSG, plus legacy OP_QUERY/OP_REPLY for the first handshake).
'   mono mongod.exe [--port 27017] [--dbpath data]      (listens on 127.0.0.1 only)
' The same exe is also the mongodump / mongorestore stand-in (Tools.vb): it acts as one when
' its file name starts with "mongodump" / "mongorestore" (a copy named mongodump.exe or
' mongorestore.exe next to mongod.exe, with the same DLLs and a copy of mongod.exe.config), or
' when the first argument is "mongodump" / "mongorestore" (mono mongod.exe mongodump --db=...).
' The programs look for them as <mongopath>\bin\mongodump(.exe) and <mongopath>\bin\mongorestore,
' where mongopath is the greatest folder under C:\Program Files\MongoDB\Server\ that holds
' bin\mongo.exe (proces.Dukintegrator.vb getmongopath).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization

Module Program
    Private nextConnId As Integer = 0
    Private nextReqId As Integer = 0

    Function Main(args As String()) As Integer
        Dim name = Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly().Location).ToLowerInvariant()
        Dim a As New List(Of String)(args)
        If a.Count > 0 AndAlso (a(0) = "mongodump" OrElse a(0) = "mongorestore") Then
            name = a(0)
            a.RemoveAt(0)
        End If
        Dim opts = Tools.ParseArgs(a)
        If name.StartsWith("mongodump") Then Return Tools.Dump(opts)
        If name.StartsWith("mongorestore") Then Return Tools.Restore(opts)

        Store.Load(If(opts.ContainsKey("dbpath"), opts("dbpath"), "data"))
        Dim port = If(opts.ContainsKey("port"), CInt(opts("port")), 27017)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("mongod stand-in listening on 127.0.0.1:" & port & ", data in " & Store.Root)
        Do
            Dim t As New Thread(AddressOf Serve)
            t.IsBackground = True
            t.Start(listener.AcceptTcpClient())
        Loop
    End Function

    ' One thread per connection: read a message, run the command, send the reply.
    Private Sub Serve(o As Object)
        Dim client = DirectCast(o, TcpClient)
        Dim connId = Interlocked.Increment(nextConnId)
        Try
            client.NoDelay = True
            Using s = client.GetStream()
                Do
                    Dim hdr = ReadN(s, 16)
                    If hdr Is Nothing Then Exit Do
                    Dim b = ReadN(s, BitConverter.ToInt32(hdr, 0) - 16)
                    If b Is Nothing Then Exit Do
                    Dim reqId = BitConverter.ToInt32(hdr, 4), op = BitConverter.ToInt32(hdr, 12)
                    If op = 2013 Then ' OP_MSG
                        Dim flags = BitConverter.ToInt32(b, 0)
                        Dim last = b.Length - If((flags And 1) <> 0, 4, 0) ' checksumPresent
                        Dim pos = 4
                        Dim cmd As BsonDocument = Nothing
                        Dim seqs As New List(Of KeyValuePair(Of String, BsonArray))
                        While pos < last
                            Dim kind = b(pos)
                            pos += 1
                            Dim size = BitConverter.ToInt32(b, pos)
                            If kind = 0 Then
                                cmd = ReadDoc(b, pos)
                            Else
                                Dim p = pos + 4
                                Dim ident = CString(b, p)
                                Dim arr As New BsonArray
                                While p < pos + size
                                    arr.Add(ReadDoc(b, p))
                                    p += BitConverter.ToInt32(b, p)
                                End While
                                seqs.Add(New KeyValuePair(Of String, BsonArray)(ident, arr))
                            End If
                            pos += size
                        End While
                        For Each kv In seqs
                            cmd(kv.Key) = kv.Value
                        Next
                        Dim reply = Commands.Run(cmd, connId)
                        If (flags And 2) = 0 Then Send(s, reqId, 2013, New Byte(4) {}, reply) ' unless moreToCome
                    ElseIf op = 2004 Then ' OP_QUERY, answered with OP_REPLY
                        Dim p = 4
                        Dim ns = CString(b, p)
                        p += 8
                        Dim cmd = ReadDoc(b, p)
                        If cmd.Contains("$query") Then cmd = cmd("$query").AsBsonDocument
                        cmd("$db") = ns.Substring(0, ns.IndexOf("."c))
                        Dim pre(19) As Byte
                        pre(16) = 1 ' numberReturned
                        Send(s, reqId, 1, pre, Commands.Run(cmd, connId))
                    Else
                        Exit Do
                    End If
                Loop
            End Using
        Catch ex As Exception
        Finally
            client.Close()
        End Try
    End Sub

    Private Function ReadN(s As Stream, n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Dim got = 0
        While got < n
            Dim r = s.Read(b, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        End While
        Return b
    End Function

    Private Function ReadDoc(b As Byte(), pos As Integer) As BsonDocument
        Using ms As New MemoryStream(b, pos, BitConverter.ToInt32(b, pos))
            Return BsonSerializer.Deserialize(Of BsonDocument)(ms)
        End Using
    End Function

    Private Function CString(b As Byte(), ByRef pos As Integer) As String
        Dim z = Array.IndexOf(b, CByte(0), pos)
        Dim r = Text.Encoding.UTF8.GetString(b, pos, z - pos)
        pos = z + 1
        Return r
    End Function

    Private Sub Send(s As Stream, responseTo As Integer, opCode As Integer, prefix As Byte(), body As Byte())
        Dim len = 16 + prefix.Length + body.Length
        Dim ms As New MemoryStream(len)
        Dim w As New BinaryWriter(ms)
        w.Write(len)
        w.Write(Interlocked.Increment(nextReqId))
        w.Write(responseTo)
        w.Write(opCode)
        w.Write(prefix)
        w.Write(body)
        w.Flush()
        s.Write(ms.GetBuffer(), 0, len)
    End Sub
End Module
