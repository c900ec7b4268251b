' Stand-in for the National Bank of Romania's daily reference exchange rates
' (www.bnr.ro/nbrfxrates.xml), which the program fetches once a day for invoices in other
' currencies. The rates are read from data/bnr/curs.txt (currency, rate and, for currencies quoted
' per 100 units, the multiplier; tab-separated) and published as those of the last banking day.
Public Module Bnr
    <Route("www.bnr.ro", "/nbrfxrates.xml")>
    Public Function Rates(r As Req) As Resp
        ' Published each banking day: on Saturday and Sunday the rates are Friday's.
        Dim zi = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(Date.UtcNow, "Europe/Bucharest").Date
        While zi.DayOfWeek = DayOfWeek.Saturday OrElse zi.DayOfWeek = DayOfWeek.Sunday
            zi = zi.AddDays(-1)
        End While
        Dim d = zi.ToString("yyyy-MM-dd")
        Dim s As New StringBuilder
        s.Append("<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf)
        s.Append("<DataSet xmlns=""http://www.bnr.ro/xsd"" xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xsi:schemaLocation=""http://www.bnr.ro/xsd nbrfxrates.xsd"">" & vbLf)
        s.Append(vbTab & "<Header>" & vbLf & vbTab & vbTab & "<Publisher>National Bank of Romania</Publisher>" & vbLf)
        s.Append(vbTab & vbTab & "<PublishingDate>" & d & "</PublishingDate>" & vbLf & vbTab & vbTab & "<MessageType>DR</MessageType>" & vbLf & vbTab & "</Header>" & vbLf)
        s.Append(vbTab & "<Body>" & vbLf & vbTab & vbTab & "<Subject>Reference rates</Subject>" & vbLf & vbTab & vbTab & "<OrigCurrency>RON</OrigCurrency>" & vbLf)
        s.Append(vbTab & vbTab & "<Cube date=""" & d & """>" & vbLf)
        For Each l In File.ReadAllLines(Shipped("bnr/curs.txt"))
            Dim p = l.Split(vbTab)
            If p.Length < 2 Then Continue For
            s.Append(vbTab & vbTab & vbTab & "<Rate currency=""" & p(0) & """" & If(p.Length > 2, " multiplier=""" & p(2) & """", "") & ">" & p(1) & "</Rate>" & vbLf)
        Next
        s.Append(vbTab & vbTab & "</Cube>" & vbLf & vbTab & "</Body>" & vbLf & "</DataSet>" & vbLf)
        Return Resp.Text(s.ToString(), "text/xml; charset=utf-8")
    End Function
End Module
