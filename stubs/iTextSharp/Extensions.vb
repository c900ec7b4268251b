' Stand-in for the iTextSharp library: instance methods the project calls on types that
' iTextSharp.LGPLv2.Core defines without them, added as extension methods in the same namespace.
Imports System.Runtime.CompilerServices
Imports System.Xml

Namespace iTextSharp.text.pdf

    Public Module StubExtensions

        ''' <summary>Puts the node in the XFA data (replacing the first element under xfa:data)
        ''' and marks the form changed, so the stamper writes the new XFA when it closes.</summary>
        <Extension>
        Public Sub FillXfaForm(xfa As XfaForm, node As XmlNode)
            Dim dom = xfa.DomDocument
            Dim data = xfa.DatasetsNode.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(
                Function(e) e.LocalName = "data" AndAlso e.NamespaceURI = XfaForm.XFA_DATA_SCHEMA)
            If data Is Nothing Then
                data = dom.CreateElement("xfa", "data", XfaForm.XFA_DATA_SCHEMA)
                xfa.DatasetsNode.AppendChild(data)
            End If
            Dim imported = dom.ImportNode(node, True)
            Dim first = data.ChildNodes.OfType(Of XmlElement)().FirstOrDefault()
            If first Is Nothing Then data.AppendChild(imported) Else data.ReplaceChild(imported, first)
            xfa.Changed = True
        End Sub

        ''' <summary>Size of the barcode in modules: columns by rows.</summary>
        <Extension>
        Public Function GetBarcodeSize(barcode As BarcodePdf417) As Rectangle
            barcode.PaintCode()
            Return New Rectangle(barcode.BitColumns, barcode.CodeRows)
        End Function

        ''' <summary>Draws the barcode at the origin of cb, one filled rectangle per dark module.</summary>
        <Extension>
        Public Function PlaceBarcode(barcode As BarcodePdf417, cb As PdfContentByte, foreground As BaseColor, moduleHeight As Single, moduleWidth As Single) As Rectangle
            barcode.PaintCode()
            Dim bits = barcode.OutBits
            Dim stride = (barcode.BitColumns + 7) \ 8
            If foreground IsNot Nothing Then cb.SetColorFill(foreground)
            For row = 0 To barcode.CodeRows - 1
                For col = 0 To barcode.BitColumns - 1
                    If (bits(row * stride + col \ 8) And (&H80 >> (col Mod 8))) <> 0 Then
                        cb.Rectangle(col * moduleWidth, (barcode.CodeRows - row - 1) * moduleHeight, moduleWidth, moduleHeight)
                    End If
                Next
            Next
            cb.Fill()
            Return New Rectangle(barcode.BitColumns * moduleWidth, barcode.CodeRows * moduleHeight)
        End Function

    End Module

End Namespace
