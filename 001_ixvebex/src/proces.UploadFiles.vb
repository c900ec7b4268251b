' Imports a batch of user-supplied files and folders into MongoDB. Each accepted file is stored in
' GridFS and described by a record in the de, fa, tr or sp collection, and a log entry counts the
' records added. The work runs in passes over the ff list, which keeps growing: folders are
' counted and expanded into their subfolders and their archive, PDF and XML files, then each
' single file is handled by extension, and finally every folder, including temporary ones filled
' along the way, has its .p7* files packed into one ZIP. Most errors are gathered into one message
' string instead of stopping the batch, and getAdobePath separately reads an Acrobat path from the
' registry.
Imports IO = System.IO
Imports MongoDB.Bson
Partial Public Class proces
    ''' <summary>
    ''' Time zone the .spv creation dates are read in; it must be set before upload_files meets a
    ''' PDF with an .spv beside it, because the conversion to UTC below uses it and fails otherwise.
    ''' </summary>
    Public ROtime As TimeZoneInfo
    ''' <summary>
    ''' ff holds files and/or folders and is edited and extended in place, so the caller sees the
    ''' added entries; mov deletes each source once stored; tip picks the collection for plain PDF
    ''' and XML files, and any value other than "de", "fa" or "tr" stores nothing for them. Returns
    ''' the gathered error text trimmed, empty when nothing failed.
    ''' </summary>
    Private Function upload_files(ff As List(Of String), mov As Boolean, tip As String) As String
        Dim upbucket As New MongoDB.Driver.GridFS.GridFSBucket(db)
        Dim collDeclaratii = db.GetCollection(Of oDe)("de")
        Dim collFacturi = db.GetCollection(Of oFa)("fa")
        Dim collTranzactii = db.GetCollection(Of oTr)("tr")
        Dim collSolicitari = db.GetCollection(Of oSp)("sp")
        Dim ffx As New List(Of String)

        Dim ffcount As Integer = 0
        Dim ffadd As Integer = 0
        Dim emesg As String = ""
        Dim amefpath As String = ""
        ' Unique per call: each archive has its .p7* entries extracted into a subfolder here named
        ' after the archive, e.g. newPath\batch\ for batch.zip.
        Dim newPath As String = AppData + "temp\" + ObjectId.GenerateNewId().ToString + "\"
        folder_clear(newPath, Date.MinValue)
        ' A single .p7* file stands for its whole folder, so its siblings are imported with it and
        ' it is packed by the final ZIP pass instead of being handled alone.
        If ff.Count = 1 AndAlso IO.Path.GetExtension(ff.Item(0)).ToLower.StartsWith(".p7") Then
            ff(0) = IO.Path.GetDirectoryName(ff.Item(0))
        End If
        For Each f In ff
            If IO.Directory.Exists(f) Then
                Try
                    ' Counts every file at any depth and of any type for the emptiness check and
                    ' the 10000 limit; ffcount is not the number imported.
                    ffcount += IO.Directory.GetFiles(f, "*.*", IO.SearchOption.AllDirectories).Length
                    ' Subfolders that directly hold files are collected because the later passes
                    ' look only at top-level files, so each such subfolder must appear in ff as a
                    ' folder of its own.
                    For Each d As IO.DirectoryInfo In New IO.DirectoryInfo(f).GetDirectories("*", IO.SearchOption.AllDirectories)
                        If d.GetFiles("*.*", IO.SearchOption.TopDirectoryOnly).Length > 0 Then
                            ffx.Add(d.FullName)
                        End If
                    Next
                Catch ex As Exception
                    emesg &= " " & ex.Message
                End Try
            Else
                If IO.File.Exists(f) Then
                    ffcount += 1
                Else
                    emesg &= " Fișierul/Folderul nu există (" & f & ")"
                End If
            End If
        Next
        ' Either limit stops the import entirely; only the log entry below is still written, with
        ' a count of zero.
        If ffcount = 0 Then
            If ff.Count = 1 Then
                emesg &= " Folderul nu conține fișiere"
            Else
                emesg &= " Folderele nu conțin fișiere"
            End If
        ElseIf ffcount > 10000 Then
            emesg &= " Numărul de fișiere (" & ffcount & ") depășește limita admisă (10000)"
        Else
            If ffx.Count > 0 Then
                ff.AddRange(ffx)
            End If
            ffx.Clear()
            ' Only these five extensions are pulled out of folders as single files; .p7* files
            ' stay in their folders for the ZIP pass, and other types in a folder are never
            ' imported, though with mov they are deleted there.
            For Each f In ff
                If IO.Directory.Exists(f) Then
                    Try
                        For Each ff1 As IO.FileInfo In New IO.DirectoryInfo(f).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                            Select Case IO.Path.GetExtension(ff1.FullName).ToLower()
                                Case ".rar", ".zip", ".7z", ".pdf", ".xml"
                                    ffx.Add(ff1.FullName)
                            End Select
                        Next
                    Catch ex As Exception
                        emesg &= " " & ex.Message
                    End Try
                End If
            Next
            If ffx.Count > 0 Then
                ff.AddRange(ffx)
            End If
            ffx.Clear()
            ' Handles each single file, both those passed in directly and those gathered from
            ' folders above; folder entries are skipped here.
            For Each f In ff

                If IO.File.Exists(f) Then
                    Dim usertrim = myUsername
                    Try
                        Dim x As New IO.FileInfo(f)
                        usertrim = Text.RegularExpressions.Regex.Replace(x.GetAccessControl().GetOwner(GetType(System.Security.Principal.NTAccount)).ToString, "[^\w\-_\\ ]", "")
                    Catch ex As Exception
                    End Try
                    Dim filename = IO.Path.GetFileNameWithoutExtension(f).ToLower()
                    Dim extension = IO.Path.GetExtension(f).ToLower()
                    Select Case extension
                        Case ".rar", ".zip", ".7z"
                            Try
                                Dim allf As String
                                Using arcfs = IO.File.OpenRead(f), reader = SharpCompress.Readers.ReaderFactory.Open(arcfs)
                                    While reader.MoveToNextEntry()
                                        If Not reader.Entry.IsDirectory Then
                                            allf = reader.Entry.Key
                                            ' Only .p7* entries are extracted, matched on the last
                                            ' four characters of the entry path, e.g. docs/a.p7m
                                            ' gives .p7m.
                                            If allf.Length > 4 AndAlso allf.Substring(allf.Length() - 4).ToLower.StartsWith(".p7") Then
                                                Dim noutbaza = IO.Path.GetFullPath(newPath & filename).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
                                                Dim noutfile = IO.Path.GetFullPath(IO.Path.Combine(newPath & filename, allf))
                                                ' Entries whose resolved path would land outside the
                                                ' archive's own folder, for instance through ..
                                                ' segments, are skipped.
                                                If noutfile.StartsWith(noutbaza, StringComparison.OrdinalIgnoreCase) Then
                                                    Dim noutcale = IO.Path.GetDirectoryName(noutfile)
                                                    If Not IO.Directory.Exists(noutcale) Then IO.Directory.CreateDirectory(noutcale)
                                                    Using st As IO.Stream = reader.OpenEntryStream(), outfile = IO.File.Create(noutfile)
                                                        st.CopyTo(outfile)
                                                        outfile.Close()
                                                        st.Close()
                                                    End Using
                                                End If
                                            End If
                                        End If
                                    End While
                                End Using
                                ' The archive is deleted only after all entries were read; a read
                                ' error goes to the Catch and keeps the archive.
                                If mov Then IO.File.Delete(f)
                            Catch ex As Exception
                                emesg &= " " & ex.Message & " (" & f & ")"
                            End Try
                        Case Else
                            If extension.StartsWith(".p7") Then
                                ' One folder per call collects loose .p7* files; it is created on
                                ' the first one and added to ff later for the ZIP pass.
                                If amefpath = "" Then
                                    amefpath = AppData + "temp\amef_" + ObjectId.GenerateNewId().ToString + "\"
                                    If Not IO.Directory.Exists(amefpath) Then
                                        IO.Directory.CreateDirectory(amefpath)
                                    End If
                                End If

                                Try
                                    If mov Then
                                        ' A name already present in amefpath makes Move or Copy
                                        ' fail; the error is recorded and the file stays where it
                                        ' was.
                                        IO.File.Move(f, amefpath + IO.Path.GetFileName(f))
                                    Else
                                        IO.File.Copy(f, amefpath + IO.Path.GetFileName(f))
                                    End If
                                Catch ex As Exception
                                    emesg &= " " & ex.Message & " (" & f & ")"
                                End Try
                            ElseIf {".pdf", ".xml"}.Contains(extension) Then
                                ' Replaces the last three characters, e.g. C:\x\a.pdf becomes
                                ' C:\x\a.spv, a JSON sidecar describing the PDF.
                                Dim spv = f.Substring(0, f.Length - 3) & "spv"
                                ' ffadd before this file, so the deletion step below can tell
                                ' whether a record was inserted for it.
                                Dim ffadd0 = ffadd
                                If extension = ".pdf" AndAlso IO.File.Exists(spv) Then
                                    Try
                                        Dim x = IO.File.ReadAllText(spv)
                                        ' A JSON object deserializes to a dictionary here, used
                                        ' late-bound through containskey and the indexer, so a
                                        ' missing key is skipped while a non-numeric id or cif
                                        ' throws and the file is reported instead.
                                        Dim y As Object = New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Object)(x)

                                        Dim oRec As New oSp With {._id = MongoDB.Bson.ObjectId.GenerateNewId(), .firma = "?", .stare_tip = 20, .stare_text = "Mesaj OK", .usn = usertrim}
                                        If y.containskey("id") Then
                                            oRec.anafId = Long.Parse(y("id"))
                                        End If
                                        If y.containskey("data_creare") Then
                                            ' Only the first ten characters are parsed as
                                            ' dd.MM.yyyy, so any time part is dropped and the
                                            ' value becomes that day at midnight.
                                            oRec.data = Date.ParseExact(y("data_creare").ToString.Substring(0, 10), "dd.MM.yyyy", System.Globalization.CultureInfo.InvariantCulture)
                                        End If
                                        ' Midnight in ROtime is turned into the matching UTC
                                        ' instant; this runs even when data_creare was absent.
                                        oRec.data = TimeZoneInfo.ConvertTime(oRec.data, ROtime, TimeZoneInfo.Utc)
                                        If y.containskey("detalii") Then
                                            oRec.detalii = y("detalii").ToString
                                        End If
                                        If y.containskey("cif") Then
                                            oRec.cui = Long.Parse(y("cif"))
                                        End If
                                        If y.containskey("id_solicitare") Then
                                            oRec.solicitare = y("id_solicitare").ToString
                                        End If
                                        If y.containskey("tip") Then
                                            oRec.tip = y("tip").ToString
                                        End If

                                        Using fs As New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read)
                                            ' The GridFS file id is kept on the record; the stored
                                            ' name is the record id followed by _spv.pdf.
                                            oRec.file_PDF = upbucket.UploadFromStream(oRec._id.ToString() & "_spv.pdf", fs)
                                            fs.Close()
                                        End Using
                                        oRec.stare_tip = 20
                                        collSolicitari.InsertOne(oRec)
                                        ffadd += 1
                                    Catch ex As Exception
                                        emesg &= " " & ex.Message & " (" & f & ")"
                                    End Try
                                Else
                                    ' These branches have no local Try, so an upload or insert
                                    ' failure leaves upload_files to its caller, ending the batch
                                    ' before the log entry.
                                    Select Case tip
                                        Case "de"
                                            Dim oRec As New oDe With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .filename = IO.Path.GetFileNameWithoutExtension(f), .stare_text = "Așteaptă analiza " & IO.Path.GetFileName(f)}
                                            oRec.time_stop = Date.Now.AddHours(1)
                                            oRec.usn = usertrim
                                            Using fs As New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read)
                                                oRec.file_PDF = upbucket.UploadFromStream(oRec._id.ToString & "_decl" & extension, fs)
                                                If extension = ".xml" Then
                                                    oRec.file_XML = oRec.file_PDF
                                                    ' For XML the upload moves to file_XML and file_PDF
                                                    ' gets Object0, so file_PDF no longer names the XML;
                                                    ' the hash is taken from the same stream after the
                                                    ' upload.
                                                    oRec.file_hash = gethash(fs)
                                                    oRec.file_PDF = Object0
                                                End If
                                                fs.Close()
                                            End Using
                                            collDeclaratii.InsertOne(oRec)
                                            ffadd += 1
                                        Case "fa"
                                            Dim oRec As New oFa With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .filename = IO.Path.GetFileNameWithoutExtension(f), .nou = False, .stare_text = "Așteaptă analiza " & IO.Path.GetFileName(f)}
                                            oRec.time_stop = Date.Now.AddHours(1)
                                            oRec.usn = usertrim
                                            Using fs As New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read)
                                                ' The file goes up under a _fact.xml name whatever
                                                ' its own extension.
                                                oRec.file_XML = upbucket.UploadFromStream(oRec._id.ToString & "_fact.xml", fs)
                                                oRec.file_hash = gethash(fs)
                                                fs.Close()
                                            End Using
                                            collFacturi.InsertOne(oRec)
                                            ffadd += 1
                                        Case "tr"
                                            Dim oRec As New oTr With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .filename = IO.Path.GetFileNameWithoutExtension(f), .nou = False, .stare_text = "Așteaptă analiza " & IO.Path.GetFileName(f)}
                                            oRec.time_stop = Date.Now.AddHours(1)
                                            oRec.usn = usertrim
                                            Using fs As New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read)
                                                oRec.file_XML = upbucket.UploadFromStream(oRec._id.ToString & "_tran.xml", fs)
                                                oRec.file_hash = gethash(fs)
                                                fs.Close()
                                            End Using
                                            collTranzactii.InsertOne(oRec)
                                            ffadd += 1
                                    End Select
                                End If
                                ' Runs for a PDF or XML only when a record was inserted.
                                ' The .spv read with a PDF is left in place.
                                If mov AndAlso ffadd > ffadd0 Then
                                    Try
                                        IO.File.Delete(f)
                                    Catch ex As Exception
                                        emesg &= " " & ex.Message & " (" & f & ")"
                                    End Try
                                End If
                            Else
                                If extension <> ".spv" Then
                                    ' Any other single file, except an .spv sidecar, is still
                                    ' stored as a de record with state 10 and time_stop 30 days
                                    ' ahead instead of one hour, so the refusal is visible.
                                    Dim oRec As New oDe With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .firma = "-", .luna = "----.--", .tip = "---", .stare_tip = 10, .stare_text = "Fișier cu extensie neacceptată (" & IO.Path.GetFileName(f) & ")", .time_start = Nothing}
                                    oRec.time_stop = Date.Now.AddDays(30)
                                    oRec.usn = usertrim
                                    Using fs As New IO.FileStream(f, IO.FileMode.Open, IO.FileAccess.Read)
                                        oRec.filename = IO.Path.GetFileNameWithoutExtension(f)
                                        oRec.file_PDF = upbucket.UploadFromStream(oRec._id.ToString & "_decl" & extension, fs)
                                        fs.Close()
                                    End Using
                                    collDeclaratii.InsertOne(oRec)
                                    ffadd += 1
                                    If mov Then
                                        Try
                                            IO.File.Delete(f)
                                        Catch ex As Exception
                                            emesg &= " " & ex.Message & " (" & f & ")"
                                        End Try
                                    End If
                                End If
                            End If
                    End Select
                End If
            Next
            If ffx.Count > 0 Then ff.AddRange(ffx)
            If amefpath <> "" Then
                ff.Add(amefpath)
            End If
            ' Each extracted archive subfolder that directly holds files becomes a folder to pack.
            If IO.Directory.Exists(newPath) Then
                For Each d As IO.DirectoryInfo In New IO.DirectoryInfo(newPath).GetDirectories("*", IO.SearchOption.AllDirectories)
                    If d.GetFiles("*.*", IO.SearchOption.TopDirectoryOnly).Length > 0 Then
                        ff.Add(d.FullName)
                    End If
                Next
            End If
            ' Folder pass: every folder entry in ff, whether given, found as a subfolder or
            ' temporary, becomes at most one de record holding a ZIP of its top-level .p7* files.
            For Each ff1 In ff
                If IO.Directory.Exists(ff1) Then
                    Dim usertrim = myUsername
                    Try
                        Dim x As New IO.DirectoryInfo(ff1)
                        usertrim = Text.RegularExpressions.Regex.Replace(x.GetAccessControl().GetOwner(GetType(System.Security.Principal.NTAccount)).ToString, "[^\w\-_\\ ]", "")
                    Catch ex As Exception
                    End Try

                    Dim files As IO.FileInfo() = New IO.DirectoryInfo(ff1).GetFiles("*.*", IO.SearchOption.TopDirectoryOnly)
                    Dim outStream As New IO.MemoryStream
                    Using archive = SharpCompress.Archives.Zip.ZipArchive.Create()
                        For Each fx In files
                            If IO.Path.GetExtension(fx.Name).ToLower.StartsWith(".p7") Then
                                ' Each file is read fully into memory before AddEntry, so no
                                ' source file stays open while the ZIP is built and saved.
                                Dim ms As New IO.MemoryStream(IO.File.ReadAllBytes(fx.FullName))
                                archive.AddEntry(fx.Name, ms)
                            End If
                        Next
                        ' A folder without .p7* files inserts nothing, yet with mov its files are
                        ' still deleted below.
                        If archive.Entries.Count > 0 Then
                            archive.SaveTo(outStream)
                            outStream.Position = 0
                            Dim oRec As New oDe With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .usn = usertrim}
                            oRec.file_ZIP = upbucket.UploadFromStream(oRec._id.ToString & "_decl.zip", outStream)
                            ' Names the first and last entries of the full listing, which may be
                            ' files that are not .p7*.
                            oRec.stare_text = "Așteaptă analiza " & files(0).Name & "-" & files(files.Length - 1).Name
                            oRec.time_stop = Date.Now.AddHours(1)
                            collDeclaratii.InsertOne(oRec)
                            ffadd += 1
                        End If
                        outStream.Close()
                    End Using
                    ' With mov every top-level file is removed, including ones never imported;
                    ' Directory.Delete is not recursive, so a folder that still has subfolders
                    ' fails and the error is added.
                    If mov Then
                        For Each fl In files
                            Try
                                IO.File.Delete(fl.FullName)
                            Catch ex As Exception
                                emesg &= ex.Message & " (" & ff1 & ")"
                            End Try
                        Next
                        Try
                            IO.Directory.Delete(ff1)
                        Catch ex As Exception
                            emesg &= ex.Message & " (" & ff1 & ")"
                        End Try
                    End If
                End If
            Next
        End If
        ' Logged under myUsername rather than the file owner; ffadd counts inserted records, so a
        ' folder ZIP counts as one.
        Dim one As New oLg With {._id = ObjectId.GenerateNewId, .data = DateTime.Now, .cat = "FileSystem", .tip = 20, .des = "Preluate " & ffadd & " fișiere", .usn = myUsername}
        db.GetCollection(Of oLg)("lg").InsertOne(one)
        Return emesg.Trim
    End Function
    ''' <summary>
    ''' Returns the App Paths entry for Acrobat.exe, falling back to AcroRd32.exe, or an empty
    ''' string when neither is registered.
    ''' </summary>
    Function getAdobePath() As String
        Dim adobePath As String = ""
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("App Paths").OpenSubKey("Acrobat.exe")
        If IsNothing(key) = True Then
            key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software").OpenSubKey("Microsoft").OpenSubKey("Windows").OpenSubKey("CurrentVersion").OpenSubKey("App Paths").OpenSubKey("AcroRd32.exe")
        End If
        If IsNothing(key) = False Then
            ' The unnamed default value of an App Paths key holds the executable's full path.
            adobePath = key.GetValue("")
        End If
        Return adobePath
    End Function
End Class
