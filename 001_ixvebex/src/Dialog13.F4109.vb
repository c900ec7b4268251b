' Generates F4109 XML declarations in a background worker for each selected company and each
' requested month. The worker argument carries a proces, a period string and a mode string. For
' each month and company, a proces.amefsUsed built from the database yields two lists of Long
' values. When the lists differ, XML is written to memory, uploaded to GridFS and referenced by a
' new record in the "de" collection. The shared cfs dictionary and sels set choose the companies,
' and each company's obs field gets a note.
Imports IO = System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Private Sub generare_f4109_bw(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
        Dim args As Object = e.Argument
        Dim d As proces = args(0)
        Dim lunaStart As Integer = 1
        Dim lunaStop As Integer = 12
        Dim an As Object = args(1).substring(0, 4)
        ' A seven-character period selects a single month read from index 5 and 6, so a period
        ' ending in "03" processes only month 3; any other length keeps months 1 to 12.
        If args(1).length = 7 Then
            lunaStart = Convert.ToInt32(args(1).substring(5, 2))
            lunaStop = lunaStart
        End If

        bgw.ReportProgress(0, {0, "Centralizare documente"})

        Dim fsb As New GridFSBucket(d.db)
        Dim coll4109 As IMongoCollection(Of proces.oDe) = d.db.GetCollection(Of proces.oDe)("de")

        For luna As Integer = lunaStart To lunaStop
            Dim dat As Date = Date.ParseExact(an & "." & luna.ToString("D2") & ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
            ' In the "termen în" mode the declared month is the one before the chosen month, so
            ' choosing month 1 declares month 12 of the previous year.
            If args(2) = "termen în" Then
                dat = dat.AddMonths(-1)
            End If
            Dim cnt As Integer = 0
            Dim generate As Integer = 0
            ' ttl counts every company, not only selected ones, so progress advances evenly over
            ' the whole dictionary.
            Dim ttl As Integer = cfs.Count
            For Each kvp As KeyValuePair(Of Long, proces.oCf) In cfs
                cnt += 1
                Dim obs As String = ""
                If sels.Contains(kvp.Key) Then
                    bgw.ReportProgress(CInt(cnt / ttl * 100), {0, kvp.Value.firma})

                    Dim we As New proces.amefsUsed(d.db, kvp.Value, dat)
                    Dim lstAmef As List(Of Long) = we.getAmefsUnused()
                    Dim lstAmefD As List(Of Long) = we.getAmefsDeclaredUnused()

                    ' Joined strings are compared, so order matters; if the unused list is empty
                    ' but the declared list is not, they still differ and a declaration with no
                    ' amef elements is written.
                    If String.Join(",", lstAmef.ToArray()) <> String.Join(",", lstAmefD.ToArray()) Then
                        Dim ms As New IO.MemoryStream()
                        Dim xw As New Xml.XmlTextWriter(ms, System.Text.Encoding.UTF8)
                        xw.Formatting = Xml.Formatting.Indented
                        xw.WriteStartDocument()
                        xw.WriteStartElement("f4109", "")
                        xw.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                        xw.WriteAttributeString("xmlns", "mfp:anaf:dgti:f4109:declaratie:v1")
                        xw.WriteAttributeString("luna", CStr(dat.Month))
                        xw.WriteAttributeString("an", CStr(dat.Year))
                        xw.WriteAttributeString("d_rec", CStr(we.isrec))
                        xw.WriteAttributeString("totalPlata_A", CStr(lstAmef.Count))
                        xw.WriteAttributeString("cif", CStr(kvp.Value._id))
                        xw.WriteAttributeString("den", kvp.Value.firma)
                        xw.WriteAttributeString("xsi:schemaLocation", "mfp:anaf:dgti:f4109:declaratie:v1 f4109.xsd")
                        Dim nr As Integer = 1
                        For Each nui As Long In lstAmef
                            xw.WriteStartElement("amef", "")
                            xw.WriteAttributeString("nui", CStr(nui))
                            xw.WriteEndElement()
                            nr += 1
                        Next
                        xw.WriteEndElement()
                        xw.WriteEndDocument()
                        xw.Flush()
                        ' The writer leaves the position at the end and the upload reads from the
                        ' current position, so the stream must be rewound.
                        ms.Position = 0

                        Dim doc As New proces.oDe With {._id = ObjectId.GenerateNewId(), .tip = "F4109", .amef = String.Join(",", lstAmef.ToArray()), .cui = kvp.Value._id, .firma = kvp.Value.firma, .luna = dat.ToString("yyyy.MM"), .rect = we.isrec = 1, .soft = "J", .stare_tip = 1, .stare_text = "Așteaptă semnarea", .time_stop = DateTime.Now.AddDays(1), .usn = d.myUsername}
                        ' The upload comes before the insert so the record stores the GridFS id
                        ' returned for the XML.
                        doc.file_XML = fsb.UploadFromStream(doc._id.ToString() & "_decl.xml", ms)
                        coll4109.InsertOne(doc)
                        ms.Close()
                        generate += 1
                    ElseIf lstAmef.Count > 0 Then
                        obs = "Toate au fost declarate" & Environment.NewLine
                    Else
                        obs &= "Nu există de declarat" & Environment.NewLine
                    End If
                End If
                ' Unselected companies and companies that got a declaration receive an empty note,
                ' which clears any earlier one.
                kvp.Value.obs = obs
            Next
            bgw.ReportProgress(100, {0, generate & " declarații generate"})
        Next

    End Sub

End Class
