Partial Public Class Form1
    Inherits System.Windows.Forms.Form
#Region "Declarari"
#End Region
End Class
