' Defines a plain record nested in the partial class proces and shaped for MongoDB storage. BsonId
' makes _id the document key, and every other public property is serialized with the default
' shown, so a newly constructed instance already holds a full document. Members group by prefix
' into fact_, file_, recip_/stare_/time_ and email_fa_ sets.
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes

Partial Public Class proces
    Public Class oFa
        <BsonId()> Public Property _id As ObjectId
        Public Property hide As Boolean = False
        Public Property filename As String = ""

        Public Property cui As Long = 0
        Public Property firma As String = ""
        Public Property tip As String = "T"

        Public Property firma_f As String = ""
        Public Property cui_f As Long = 0
        Public Property firma_c As String = ""
        Public Property cui_c As Long = 0
        Public Property firma_l As String = ""

        Public Property fact_itc As Integer = 380
        Public Property fact_id As String = ""
        ''' <summary>
        ''' Nothing for a Date is DateTime.MinValue, not null, so an unset date is still written
        ''' with that value.
        ''' </summary>
        Public Property fact_data As Date = Nothing
        Public Property fact_sum As Decimal = 0D
        Public Property fact_mon As String = "RON"
        Public Property fact_ctr As String = ""
        Public Property fact_ctri As String = ""
        Public Property fact_ord As String = ""
        Public Property fact_ordi As String = ""

        Public Property standard As String = "UBL"
        Public Property aviz_id As String = ""

        ''' <summary>
        ''' With no initializer, file_XML and file_ZIP keep ObjectId's default until they are
        ''' assigned.
        ''' </summary>
        Public Property file_XML As ObjectId
        Public Property file_hash As String = ""
        Public Property file_ZIP As ObjectId

        Public Property nou As Boolean = True
        Public Property recip_id As Long = 0
        ''' <summary>
        ''' Set from the local clock when the instance is constructed, not when it is saved.
        ''' </summary>
        Public Property recip_data As Date = Now
        Public Property rasp_id As Long = 0
        Public Property mesaj_id As Long = 0
        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""
        Public Property time_init As Date = Nothing
        Public Property time_start As Date = Nothing
        Public Property time_stop As Date = Nothing

        Public Property email_fa_id As ObjectId
        Public Property email_fa_stare As Integer = 0

        Public Property usn As String = ""
    End Class
End Class
