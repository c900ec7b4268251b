' Declares holder classes nested in tbfilters that pair two bounds, or carry a text or a key,
' value and type, some with an eq flag. They hold only public fields with defaults and no methods,
' so the code that fills them gives them meaning.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.IO.Compression
Imports OfficeOpenXml
Imports OfficeOpenXml.Style.XmlAccess
Imports MongoDB
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.IdGenerators
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Driver

Imports MongoDB.Driver.GridFS
Imports MongoDB.Driver.Core
Imports System.Security.Cryptography
Imports OfficeOpenXml.ConditionalFormatting.Contracts
Imports System.Net.Mail

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Public Class tbfilters
        Class oDtiv
            ''' <summary>
            ''' Assigning Nothing to a Date yields its default value (midnight, 1 January of year
            ''' 1), so an unset bound is that value, never null.
            ''' </summary>
            Public vstart As Date = Nothing
            Public vstop As Date = Nothing
            Public eq As Boolean = True
        End Class
        Private Class oLuiv
            Public ustart As String = Nothing
            Public ustop As String = Nothing
        End Class
        Private Class oTipv
            Public tip As String = Nothing
            Public per As Integer = 0
        End Class
        Private Class oTxtf
            Public txt As String = Nothing
            Public eq As Boolean = True
        End Class
        Private Class oFld
            Public key As String = ""
            Public val As Object = ""
            Public typ As String = "S"
            Public eq As Boolean = True
        End Class
    End Class


End Class
