' Holds a nested record; domiciliu through emitent declare no type, so they are Object properties
' that start as empty strings.
Imports MongoDB.Bson

Partial Public Class proces
    Public Class oTitular
        Public Property domiciliu = ""
        Public Property act = ""
        Public Property seria = ""
        Public Property nr = ""
        Public Property emitent = ""
        Public Property data As Date = Nothing
        Public Property file_PDF As ObjectId
    End Class
End Class
