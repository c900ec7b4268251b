' Declares the record classes nested inside proces. The driver serializes oSp, oAc, oEm and oEt
' with a BsonId key, while oUser, oHtm and oAcs have no key. Each class is a plain property bag.
' Its initializers give every new instance a known starting state, so callers fill in only what
' they need. Records point to each other and to files through ObjectId properties such as file_PDF
' or email_sp_id rather than nesting objects. Several classes keep a numeric stare_tip alongside a
' stare_text.
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes

Partial Public Class proces

    Partial Public Class oUser
        Private _vre As Boolean
        ''' <summary>
        ''' _cuis has no initializer, so cuis is Nothing until a list is assigned, and callers must
        ''' set it before adding items.
        ''' </summary>
        Private _cuis As List(Of Long)

        Public Property vre As Boolean
            Get
                Return _vre
            End Get
            Set(value As Boolean)
                _vre = value
            End Set
        End Property

        Public Property cuis As List(Of Long)
            Get
                Return _cuis
            End Get
            Set(value As List(Of Long))
                _cuis = value
            End Set
        End Property
    End Class

    Public Class oHtm
        Public Property imp As Boolean = False
        Public Property nume As String = ""
        Public Property cat As String = ""
        Public Property subject As String = ""
        Public Property message As String = ""
    End Class

    Public Class oAcs
        Public Property nume As String = ""
        ''' <summary>
        ''' An upper bound of 3 gives a four-element array, all zero until filled, so valid indexes
        ''' are 0 to 3.
        ''' </summary>
        Public Property cifpoz As Integer() = New Integer(3) {}
        ''' <summary>
        ''' Starts at -1 rather than 0, so a new instance differs from one whose sumcrt was set to
        ''' zero.
        ''' </summary>
        Public Property sumcrt As Integer = -1
        Public Property signkey As String = ""
        ''' <summary>
        ''' An upper bound of 1 gives two elements, indexes 0 and 1.
        ''' </summary>
        Public Property signpoz As Integer() = New Integer(1) {}
        Public Property emodel As String = ""
        Public Property file_PDF As ObjectId
    End Class

    Public Class oSp
        ''' <summary>
        ''' BsonId makes this property the document's _id when the MongoDB driver maps the class.
        ''' </summary>
        <BsonId()> Public Property _id As ObjectId
        Public Property hide As Boolean = False

        Public Property anafId As Long = 0
        Public Property firma As String = ""
        Public Property cui As Long = 0

        ''' <summary>
        ''' Date.Now is evaluated each time an instance is constructed, so two records built at
        ''' different moments get different data values.
        ''' </summary>
        Public Property data As DateTime = Date.Now
        Public Property solicitare As String = ""
        ''' <summary>
        ''' Nothing assigned to a DateTime yields its default value, DateTime.MinValue, not a null.
        ''' Code testing whether solicitat or the time_ fields were set must compare against that
        ''' value.
        ''' </summary>
        Public Property solicitat As DateTime = Nothing
        Public Property intrebare As String = ""
        Public Property tip As String = ""
        Public Property detalii As String = ""

        Public Property docnr As String = ""
        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""
        Public Property time_init As DateTime = Nothing
        Public Property time_start As DateTime = Nothing
        Public Property time_stop As DateTime = Nothing

        Public Property file_PDF As ObjectId
        Public Property file_att As ObjectId
        Public Property att_ext As String = ""

        Public Property nou As Boolean = True
        Public Property descarcat As Date = Nothing

        ''' <summary>
        ''' The New initializer gives each instance its own empty list, so payments can be added
        ''' without a null check.
        ''' </summary>
        Public Property plati As New List(Of oPlata)
        Public Property pl_data As Date = Nothing

        Public Property email_sp_id As ObjectId
        Public Property email_pl_id As ObjectId
        Public Property sms_pl_id As ObjectId
        Public Property email_sp_stare As Integer = 0
        Public Property email_pl_stare As Integer = 0
        Public Property sms_pl_stare As Integer = 0

        Public Property usn As String = ""
    End Class

    Public Class oAc
        <BsonId()> Public Property _id As ObjectId
        Public Property hide As Boolean = False

        Public Property firma As String = ""
        Public Property cui As Long = 0

        Public Property prioritate As Integer = 0
        Public Property activitate As String = ""
        ''' <summary>
        ''' data_init and time_start both start at construction time, while data_final stays at
        ''' DateTime.MinValue until assigned.
        ''' </summary>
        Public Property data_init As DateTime = Date.Now
        Public Property data_final As DateTime = Nothing
        Public Property time_start As DateTime = Date.Now
        Public Property res As String = ""
        Public Property solicitare As String = ""
        Public Property raspuns As String = ""

        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""

        Public Property file_sol As ObjectId
        Public Property file_ras As ObjectId

        Public Property notif As Boolean = False

        Public Property furnizor As Long = 0
        Public Property contract As String = ""
        ''' <summary>
        ''' cant starts at 1 while tarif starts at 0, so a new record has one unit at zero price.
        ''' </summary>
        Public Property cant As Decimal = 1
        Public Property tarif As Decimal = 0
        Public Property mon As String = ""
        Public Property um As String = ""

        Public Property factura_id As ObjectId

        Public Property email_ac_id As ObjectId
        Public Property email_ac_stare As Integer = 0

        Public Property usn As String = ""
    End Class

    Public Class oEm
        <BsonId()> Public Property _id As ObjectId
        Public Property uid As Integer = 0
        Public Property data As Date = Date.Now
        Public Property expe As String = ""
        Public Property dest As String = ""
        Public Property firma As String = ""
        Public Property cui As Long = 0
        Public Property amef As String = ""
        Public Property stare_tip As Integer = 0
        Public Property stare_text As String = ""
        Public Property usn As String = ""
    End Class

    Partial Public Class oEt
        <BsonId()> Public Property _id As ObjectId
        Public Property body As ObjectId

        ''' <summary>
        ''' Gives each field a starting value: the current time, empty strings, a zero cui and a
        ''' fresh attachment list. stare_tip starts at 3 with a matching stare_text, so changing one
        ''' without the other leaves the pair inconsistent.
        ''' </summary>
        Public Sub New()
            data = Date.Now
            expe = ""
            dest = ""
            firma = ""
            cui = 0
            tip = ""
            mesaj = ""
            attas = New List(Of oAtt)
            stare_tip = 3
            stare_text = "Așteaptă transmiterea"
            time_start = Nothing
            time_stop = Nothing
            usn = ""
        End Sub
    End Class

End Class
