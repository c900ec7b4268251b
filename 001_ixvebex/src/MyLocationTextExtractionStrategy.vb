Imports iTextSharp.text.pdf.parser

''' <summary>
''' Text extraction that also keeps where each run of text stands: the pieces that continue one
''' another on the same baseline are joined into one oPDFtxtpos, tagged with the page in myPage.
''' </summary>
Public Class MyLocationTextExtractionStrategy
    Inherits LocationTextExtractionStrategy

    Public myPage As Integer = 1
    Public myPoints As New List(Of proces.oPDFtxtpos)
    Private last As proces.oPDFtxtpos

    Public Overrides Sub RenderText(renderInfo As TextRenderInfo)
        MyBase.RenderText(renderInfo)
        Dim b = renderInfo.GetBaseline()
        Dim s = b.GetStartPoint(), e = b.GetEndPoint()
        Dim sw = Math.Max(renderInfo.GetSingleSpaceWidth(), 1)
        If last IsNot Nothing AndAlso last.page = myPage AndAlso Math.Abs(last.lastY - s(Vector.I2)) < 1 AndAlso Math.Abs(s(Vector.I1) - last.lastX) <= sw * 2 Then
            If s(Vector.I1) - last.lastX > sw / 2 Then last.text &= " "
            last.text &= renderInfo.GetText()
        Else
            last = New proces.oPDFtxtpos With {.text = renderInfo.GetText(), .page = myPage, .firstX = s(Vector.I1), .firstY = s(Vector.I2)}
            myPoints.Add(last)
        End If
        last.lastX = e(Vector.I1) : last.lastY = e(Vector.I2)
    End Sub
End Class
