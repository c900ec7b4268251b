''' <summary>
''' The tab control of the designers of Form1.GridRefresh, Dialog5.Fields, Dialog7.Vector, Dialog25 and Dialog27.Fields:
''' a plain TabControl whose tabs may stand on the left (Alignment), their captions drawn level.
''' </summary>
Public Class DotNetBarTabcontrol
    Inherits TabControl

    Public Sub New()
        DrawMode = TabDrawMode.OwnerDrawFixed
        SizeMode = TabSizeMode.Fixed
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        Dim r = GetTabRect(e.Index)
        e.Graphics.FillRectangle(If(e.Index = SelectedIndex, SystemBrushes.Window, SystemBrushes.Control), r)
        TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, Font, r, ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
    End Sub
End Class
