Imports System.Data.SqlClient
Imports System.Math
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports OfficeOpenXml
Imports iTextSharp

Partial Public Class Form1

    Inherits System.Windows.Forms.Form

End Class
