' Stand-in for the iTextSharp library: namespace iTextSharp.text.pdf.parser (page text extraction),
' which iTextSharp.LGPLv2.Core lacks. The page is parsed by PdfPig; its letters are grouped into
' text pieces that are fed to the strategy, as iTextSharp does for each text-showing operation.
Imports System.Runtime.CompilerServices
Imports System.Text

Namespace iTextSharp.text.pdf.parser

    Public Class Vector
        Public Const I1 As Integer = 0
        Public Const I2 As Integer = 1
        Public Const I3 As Integer = 2
        Private ReadOnly vals() As Single

        Public Sub New(x As Single, y As Single, z As Single)
            vals = {x, y, z}
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Single
            Get
                Return vals(index)
            End Get
        End Property

        Public Function Subtract(v As Vector) As Vector
            Return New Vector(vals(0) - v(0), vals(1) - v(1), vals(2) - v(2))
        End Function

        Public Function Cross(v As Vector) As Vector
            Return New Vector(vals(1) * v(2) - vals(2) * v(1), vals(2) * v(0) - vals(0) * v(2), vals(0) * v(1) - vals(1) * v(0))
        End Function

        Public Function Dot(v As Vector) As Single
            Return vals(0) * v(0) + vals(1) * v(1) + vals(2) * v(2)
        End Function

        Public Function LengthSquared() As Single
            Return Dot(Me)
        End Function

        Public Function Length() As Single
            Return CSng(Math.Sqrt(LengthSquared()))
        End Function

        Public Function Normalize() As Vector
            Dim l = Length()
            Return New Vector(vals(0) / l, vals(1) / l, vals(2) / l)
        End Function
    End Class

    Public Class LineSegment
        Private ReadOnly startPoint, endPoint As Vector

        Public Sub New(startPoint As Vector, endPoint As Vector)
            Me.startPoint = startPoint
            Me.endPoint = endPoint
        End Sub

        Public Function GetStartPoint() As Vector
            Return startPoint
        End Function

        Public Function GetEndPoint() As Vector
            Return endPoint
        End Function

        Public Function GetLength() As Single
            Return endPoint.Subtract(startPoint).Length()
        End Function
    End Class

    ''' <summary>One piece of text as drawn on the page, in PDF user space (origin bottom left).</summary>
    Public Class TextRenderInfo
        Private ReadOnly text As String
        Private ReadOnly baseline, ascentLine, descentLine As LineSegment
        Private ReadOnly spaceWidth As Single

        Friend Sub New(text As String, baseline As LineSegment, ascentLine As LineSegment, descentLine As LineSegment, spaceWidth As Single)
            Me.text = text
            Me.baseline = baseline
            Me.ascentLine = ascentLine
            Me.descentLine = descentLine
            Me.spaceWidth = spaceWidth
        End Sub

        Public Function GetText() As String
            Return text
        End Function

        Public Function GetBaseline() As LineSegment
            Return baseline
        End Function

        Public Function GetAscentLine() As LineSegment
            Return ascentLine
        End Function

        Public Function GetDescentLine() As LineSegment
            Return descentLine
        End Function

        Public Function GetSingleSpaceWidth() As Single
            Return spaceWidth
        End Function
    End Class

    Public Interface ITextExtractionStrategy
        Sub RenderText(renderInfo As TextRenderInfo)
        Function GetResultantText() As String
    End Interface

    ''' <summary>Text in drawing order: a new line when the baseline moves off the previous one,
    ''' a space when the gap exceeds half a space.</summary>
    Public Class SimpleTextExtractionStrategy
        Implements ITextExtractionStrategy
        Private ReadOnly result As New StringBuilder
        Private lastStart, lastEnd As Vector

        Public Overridable Sub RenderText(renderInfo As TextRenderInfo) Implements ITextExtractionStrategy.RenderText
            Dim text = renderInfo.GetText()
            Dim start = renderInfo.GetBaseline().GetStartPoint()
            Dim [end] = renderInfo.GetBaseline().GetEndPoint()
            If result.Length > 0 Then
                Dim dir = lastEnd.Subtract(lastStart)
                Dim offLine = dir.LengthSquared() > 0 AndAlso dir.Cross(lastStart.Subtract(start)).LengthSquared() / dir.LengthSquared() > 1
                ' When the previous piece's baseline has zero length, this stub starts a new line
                ' if the two starts differ in height by more than 1 unit. iTextSharp computes zero
                ' divided by zero there, gets NaN and never starts a new line in that case.
                If offLine OrElse (dir.LengthSquared() = 0 AndAlso Math.Abs(start(Vector.I2) - lastStart(Vector.I2)) > 1) Then
                    result.Append(ControlChars.Lf)
                ElseIf result(result.Length - 1) <> " "c AndAlso text.Length > 0 AndAlso text(0) <> " "c AndAlso
                        lastEnd.Subtract(start).Length() > renderInfo.GetSingleSpaceWidth() / 2 Then
                    result.Append(" "c)
                End If
            End If
            result.Append(text)
            lastStart = start
            lastEnd = [end]
        End Sub

        Public Overridable Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
            Return result.ToString()
        End Function
    End Class

    ''' <summary>Text sorted by position: lines top to bottom, pieces left to right within a line.</summary>
    Public Class LocationTextExtractionStrategy
        Implements ITextExtractionStrategy
        Private ReadOnly pieces As New List(Of Piece)

        Private Class Piece
            Public Text As String
            Public Orientation, Perpendicular As Integer
            Public ParallelStart, ParallelEnd, SpaceWidth As Single
        End Class

        Public Overridable Sub RenderText(renderInfo As TextRenderInfo) Implements ITextExtractionStrategy.RenderText
            Dim start = renderInfo.GetBaseline().GetStartPoint()
            Dim [end] = renderInfo.GetBaseline().GetEndPoint()
            Dim dir = [end].Subtract(start)
            dir = If(dir.Length() = 0, New Vector(1, 0, 0), dir.Normalize())
            pieces.Add(New Piece With {
                .Text = renderInfo.GetText(),
                .Orientation = CInt(Fix(Math.Atan2(dir(Vector.I2), dir(Vector.I1)) * 1000)),
                .Perpendicular = CInt(Fix(start.Subtract(New Vector(0, 0, 1)).Cross(dir)(Vector.I3))),
                .ParallelStart = dir.Dot(start),
                .ParallelEnd = dir.Dot([end]),
                .SpaceWidth = renderInfo.GetSingleSpaceWidth()})
        End Sub

        Public Overridable Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
            Dim sb As New StringBuilder
            Dim last As Piece = Nothing
            For Each p In pieces.OrderBy(Function(x) x.Orientation).ThenBy(Function(x) x.Perpendicular).ThenBy(Function(x) x.ParallelStart)
                If last IsNot Nothing Then
                    If p.Orientation = last.Orientation AndAlso p.Perpendicular = last.Perpendicular Then
                        Dim gap = p.ParallelStart - last.ParallelEnd
                        If (gap < -p.SpaceWidth OrElse gap > p.SpaceWidth / 2) AndAlso
                                Not p.Text.StartsWith(" ") AndAlso Not last.Text.EndsWith(" ") Then sb.Append(" "c)
                    Else
                        sb.Append(ControlChars.Lf)
                    End If
                End If
                sb.Append(p.Text)
                last = p
            Next
            Return sb.ToString()
        End Function
    End Class

    Public NotInheritable Class PdfTextExtractor
        Private Shared ReadOnly docs As New ConditionalWeakTable(Of PdfReader, UglyToad.PdfPig.PdfDocument)

        ''' <summary>Feeds the page's text pieces to the strategy and returns its resultant text.
        ''' Like iTextSharp, a strategy reused across pages keeps what earlier pages gave it.</summary>
        Public Shared Function GetTextFromPage(reader As PdfReader, pageNumber As Integer, strategy As ITextExtractionStrategy) As String
            Dim page = docs.GetValue(reader, AddressOf OpenDocument).GetPage(pageNumber)
            Dim group As New List(Of UglyToad.PdfPig.Content.Letter)
            For Each l In page.Letters
                If group.Count > 0 Then
                    Dim prev = group(group.Count - 1)
                    Dim gap = Math.Abs(l.StartBaseLine.X - prev.EndBaseLine.X) + Math.Abs(l.StartBaseLine.Y - prev.EndBaseLine.Y)
                    ' Pieces come from grouping PdfPig letters, not from text-showing operators. A
                    ' letter starts a new piece when its TextSequence differs, or when its start
                    ' lies more than a tenth of the previous letter's point size (at least 1) from
                    ' that letter's end, with the x and y distances summed. At 12 pt, for example,
                    ' that is more than 1.2 units.
                    If l.TextSequence <> prev.TextSequence OrElse gap > 0.1 * Math.Max(prev.PointSize, 1) Then
                        Render(group, strategy)
                        group.Clear()
                    End If
                End If
                group.Add(l)
            Next
            If group.Count > 0 Then Render(group, strategy)
            Return strategy.GetResultantText()
        End Function

        Private Shared Function OpenDocument(reader As PdfReader) As UglyToad.PdfPig.PdfDocument
            Dim file = reader.SafeFile
            file.ReOpen()
            file.Seek(0)
            Dim data(file.Length - 1) As Byte
            file.ReadFully(data)
            file.Close()
            Return UglyToad.PdfPig.PdfDocument.Open(data)
        End Function

        Private Shared Sub Render(letters As List(Of UglyToad.PdfPig.Content.Letter), strategy As ITextExtractionStrategy)
            Dim first = letters(0), last = letters(letters.Count - 1)
            Dim space = letters.FirstOrDefault(Function(l) l.Value = " " AndAlso l.Width > 0)
            ' iTextSharp takes the space width from the font. This stub uses the width of a space
            ' letter in the piece, or else 0.278 times the first letter's point size (2.78 at 10
            ' pt).
            Dim spaceWidth = If(space IsNot Nothing, space.Width, 0.278 * first.PointSize)
            ' The ascent and descent lines here follow the top and bottom of PdfPig's loose glyph
            ' boxes, not the font's ascent and descent as in iTextSharp.
            strategy.RenderText(New TextRenderInfo(
                String.Concat(letters.Select(Function(l) l.Value)),
                Segment(first.StartBaseLine, last.EndBaseLine),
                Segment(first.GlyphRectangleLoose.TopLeft, last.GlyphRectangleLoose.TopRight),
                Segment(first.GlyphRectangleLoose.BottomLeft, last.GlyphRectangleLoose.BottomRight),
                CSng(spaceWidth)))
        End Sub

        Private Shared Function Segment(a As UglyToad.PdfPig.Core.PdfPoint, b As UglyToad.PdfPig.Core.PdfPoint) As LineSegment
            Return New LineSegment(New Vector(CSng(a.X), CSng(a.Y), 1), New Vector(CSng(b.X), CSng(b.Y), 1))
        End Function
    End Class

End Namespace
