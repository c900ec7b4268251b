' Shows each hovered control's Tag text as its tooltip, using one shared handler attached to the
' MouseHover event of every listed control.
Imports System.Data.OleDb


Imports MongoDB.Bson
Imports MongoDB.Bson.IO
Imports MongoDB.Bson.Serialization

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    Private Sub vfcif_MouseHover(sender As Object, e As System.EventArgs) Handles vfnume.MouseHover, vfcui.MouseHover, vfcaen.MouseHover, vfiban.MouseHover, vfres.MouseHover, vfrepfun.MouseHover, vfrep.MouseHover, vftel.MouseHover, vfemail.MouseHover, vfregcom.MouseHover, vfadresa.MouseHover, vvaid.MouseHover, vbnume.MouseHover, vbcontract.MouseHover, vbfurnizor.MouseHover, vcnume.MouseHover, vfemaildecl.MouseHover, vvobe.MouseHover, vvstart.MouseHover, vfali.MouseHover, vfemailfi.MouseHover, vfcp.MouseHover, vfcert.MouseHover
        ' Set again on each hover, so the tip stays visible for 15000 ms (15 seconds).
        ToolTip1.AutoPopDelay = 15000
        ' The text comes from the hovered control's Tag, so to change a tip you edit that
        ' control's Tag.
        ToolTip1.SetToolTip((sender), sender.Tag)
    End Sub
End Class
