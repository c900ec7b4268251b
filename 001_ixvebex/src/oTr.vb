' Defines a nested MongoDB record laid out like oFa. BsonId makes _id the document key, and every
' public property is serialized with its default. Unlike oFa, it adds a ver number that starts at
' 1 and a recip_uit string. It has no file_ZIP, rasp_id or mesaj_id.
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes

Partial Public Class proces
    Public Class oTr
        <BsonId()> Public Property _id As ObjectId
        Public Property hide As Boolean = False
        Public Property filename As String = ""
        Public Property ver As Integer = 1

        Public Property cui As Long = 0
        Public Property firma As String = ""

        Public Property firma_p As String = ""
        Public Property firma_t As String = ""
        Public Property vehicul As String = ""

        Public Property tr_tipop As Integer = 0
        ''' <summary>
        ''' Nothing yields DateTime.MinValue here too, so tr_data and the time_ fields are never
        ''' null.
        ''' </summary>
        Public Property tr_data As Date = Nothing
        Public Property tr_ref As String = ""

        Public Property file_XML As ObjectId
        Public Property file_hash As String = ""

        Public Property nou As Boolean = True
        Public Property recip_id As Long = 0
        Public Property recip_uit As String = ""
        ''' <summary>
        ''' Takes the local clock at construction, as recip_data does in oFa.
        ''' </summary>
        Public Property recip_data As Date = Now
        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""
        Public Property time_init As Date = Nothing
        Public Property time_start As Date = Nothing
        Public Property time_stop As Date = Nothing

        Public Property email_tr_id As ObjectId
        Public Property email_tr_stare As Integer = 0

        Public Property usn As String = ""
    End Class
End Class
