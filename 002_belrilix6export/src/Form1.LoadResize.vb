' Sets up MongoDB serialization on load, then sizes the grids inside Panel1 on load and on each
' resize, splitting the width when DataGridView2 is visible.
Imports MongoDB
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Bson.Serialization.Serializers
Imports MongoDB.Bson.Serialization.Conventions
Imports MongoDB.Bson.Serialization.Options
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.Math
Imports System.Web.HttpUtility

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub probleme(msg As String)
        MessageBox.Show(msg, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim pack As New ConventionPack
        pack.Add(New IgnoreExtraElementsConvention(True))
        ' Because the predicate accepts every type, extra fields in stored documents are skipped
        ' instead of failing deserialization.
        ConventionRegistry.Register("IgnoreExtraElements", pack, Function(Type) True)
        ' Decimals map to BSON doubles, and both converter flags allow overflow and truncation, so
        ' precision loss does not throw.
        BsonSerializer.RegisterSerializer(
            GetType(Decimal),
            New DecimalSerializer(BsonType.Double,
            New RepresentationConverter(True, True)))

        load_start()
        resize_dgv()

    End Sub

    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        resize_dgv()
    End Sub

    Private Sub resize_dgv()
        Dim wt = Panel1.Width - 22
        Dim ht = Panel1.Height
        If DataGridView2.Visible Then
            DataGridView1.Size = New System.Drawing.Size(CInt(wt * 0.6), ht)
            ' This uses the same rounding as the first width, so the two widths sum to wt: a wt of
            ' 1001 gives 601 and 400.
            DataGridView2.Size = New System.Drawing.Size(CInt(wt - Math.Round(wt * 0.6)), ht)
        Else
            DataGridView1.Size = New System.Drawing.Size(wt, ht)
        End If
    End Sub

End Class
