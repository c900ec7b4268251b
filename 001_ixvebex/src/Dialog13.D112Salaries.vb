' Downloads an XML declaration from GridFS and tallies the insured-person entries in it, returning
' a two-element array. The first element is a weighted headcount and the second counts entries
' with asigScu equal to "1". Only entries whose dataSf matches the last day of the month in
' de.luna, or which have no dataSf, are counted. Any exception is caught, so the totals reached up
' to that point are returned.
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.IO
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Partial Public Class Dialog13
    Inherits Form

    Private Function salsD112(de As proces.oDe, bucket As GridFSBucket) As Double()
        Dim pl2 As Decimal
        Dim dpl As Decimal
        pl2 = 0
        dpl = 0
        Try
            Dim ms As New MemoryStream
            Dim x_document = New Xml.XmlDocument
            bucket.DownloadToStream(de.file_XML, ms)
            ms.Position = 0
            x_document.Load(ms)
            ms.Close()

            Dim ds0 As String
            Dim pn1 As Integer
            ' de.luna is expected as "yyyy.MM": for "2023.02", the first becomes 2023.02.01, then
            ' adding a month and subtracting a day gives "28.02.2023".
            Dim dt1 As DateTime = DateTime.ParseExact(de.luna + ".01", "yyyy.MM.dd", System.Globalization.CultureInfo.InvariantCulture)
            dt1 = dt1.AddMonths(1)
            dt1 = dt1.AddDays(-1)
            ds0 = dt1.ToString("dd.MM.yyyy")
            pn1 = 1900
            ' Plain string comparison works here because the keys are fixed-width "yyyy.MM". The
            ' later, higher thresholds overwrite the earlier ones, so "2023.05" ends at 3000.
            If de.luna >= "2019.01" Then pn1 = 2080
            If de.luna >= "2020.01" Then pn1 = 2230
            If de.luna >= "2021.01" Then pn1 = 2300
            If de.luna >= "2022.01" Then pn1 = 2550
            If de.luna >= "2023.01" Then pn1 = 3000
            If de.luna >= "2023.10" Then pn1 = 3300

            Dim root = x_document.DocumentElement
            Dim namespaceManager = New Xml.XmlNamespaceManager(x_document.NameTable)
            ' Binds a prefix to the root's own namespace so the XPath queries below can match
            ' namespaced child elements.
            namespaceManager.AddNamespace("xsi", root.OwnerDocument.DocumentElement.NamespaceURI)
            Dim nodeSelect = root.SelectNodes("xsi:asigurat", namespaceManager)
            For Each xVal As Xml.XmlNode In nodeSelect
                ' The integer 1 converts to True, so an entry without dataSf is included.
                Dim s_dp As Boolean = 1
                If Not IsNothing(xVal.Attributes("dataSf")) Then s_dp = (xVal.Attributes("dataSf").Value = ds0)

                If s_dp = True Then
                    If Not IsNothing(xVal.Attributes("asigScu")) Then
                        If xVal.Attributes("asigScu").Value = "1" Then dpl = dpl + 1
                    End If
                    Dim nodeSL = xVal.SelectNodes("xsi:asiguratA", namespaceManager)
                    Dim tp1 = "A"
                    ' Reads asiguratB1 children only when there are no asiguratA children, and tp1
                    ' switches the attribute-name prefix to match.
                    If nodeSL.Count = 0 Then
                        nodeSL = xVal.SelectNodes("xsi:asiguratB1", namespaceManager)
                        tp1 = "B1"
                    End If
                    For Each zVal As Xml.XmlNode In nodeSL
                        Dim tipOcc = ""
                        If Not IsNothing(zVal.Attributes(tp1 + "_1")) Then tipOcc = zVal.Attributes(tp1 + "_1").Value

                        Select Case tipOcc
                            Case "1", "46", "48", "25", "27", "31", "42", "32", "43", "37", "44", "51", "52", "53", "38", "2", "14"
                                Dim nzi = ""
                                If Not IsNothing(zVal.Attributes(tp1 + "_3")) Then nzi = zVal.Attributes(tp1 + "_3").Value
                                ' "N" adds a whole unit. Any other value drops its first character
                                ' and divides the rest by the _4 value, which defaults to 8: "P4"
                                ' without _4 adds 0.5.
                                If nzi = "N" Then
                                    pl2 = pl2 + 1
                                Else
                                    Dim zp1 = Integer.Parse(nzi.Substring(1))
                                    Dim zp2 = 8
                                    If Not IsNothing(zVal.Attributes(tp1 + "_4")) Then zp2 = Integer.Parse(zVal.Attributes(tp1 + "_4").Value)
                                    pl2 = pl2 + zp1 / zp2
                                End If
                            ' These codes add one only when _sal1 reaches the month's threshold
                            ' pn1.
                            Case "12", "13", "6"
                                Dim xp1 = 0
                                If Not IsNothing(zVal.Attributes(tp1 + "_sal1")) Then xp1 = Integer.Parse(zVal.Attributes(tp1 + "_sal1").Value)
                                pl2 = pl2 + If(xp1 >= pn1, 1, 0)
                        End Select
                    Next
                End If
            Next
        Catch ex As Exception

        End Try

        ' The Decimal totals are widened to Double in the returned array.
        salsD112 = {pl2, dpl}
    End Function
End Class
