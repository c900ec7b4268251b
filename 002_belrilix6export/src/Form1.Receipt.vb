' Defines the receipt document that the MongoDB driver maps to and from a collection, and the
' per-entry value pair stored inside it. Most properties carry BsonElement attributes, so they are
' stored under short element names instead of their property names. The BsonId attribute makes Id
' the document's _id. Two read-only properties are excluded from storage and exist only to present
' the stored dates in a local time zone.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports MongoDB.Driver
Imports MongoDB.Bson


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Public Class Receipt
        Private _id As String
        Private _taxId As Long
        Private _uniqueNumber As Long
        Private _data As Date
        Private _zetNumber As Integer
        Private _recip_id As Long
        Private _recip_data As Date
        Private _receiptCount As Integer
        Private _total As Decimal
        ''' <summary>
        ''' Keyed by string and kept in ordinal-by-comparer key order by SortedDictionary, so
        ''' iterating the entries yields a stable, sorted sequence regardless of insertion order.
        ''' </summary>
        Private _coteZ As SortedDictionary(Of String, ReceiptLine)
        ''' <summary>
        ''' Amount per payment key, again sorted by key. A duplicate key is rejected by Add and
        ''' overwrites an existing entry through the indexer.
        ''' </summary>
        Private _payments As SortedDictionary(Of String, Decimal)

        ''' <summary>
        ''' Maps this property to the document's _id, so its value must be unique within the
        ''' collection.
        ''' </summary>
        <MongoDB.Bson.Serialization.Attributes.BsonId>
        Public Property Id As String
            Get
                Return _id
            End Get
            Set(value As String)
                _id = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("cui")>
        Public Property FirmId As Long
            Get
                Return _taxId
            End Get
            Set(value As Long)
                _taxId = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("nui")>
        Public Property Nui As Long
            Get
                Return _uniqueNumber
            End Get
            Set(value As Long)
                _uniqueNumber = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("data")>
        Public Property [Date] As Date
            Get
                Return _data
            End Get
            Set(value As Date)
                _data = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("zet")>
        Public Property ZNumber As Integer
            Get
                Return _zetNumber
            End Get
            Set(value As Integer)
                _zetNumber = value
            End Set
        End Property

        ''' <summary>
        ''' With no BsonElement attribute, the driver stores this property under its own name,
        ''' recip_id.
        ''' </summary>
        Public Property recip_id As Long
            Get
                Return _recip_id
            End Get
            Set(value As Long)
                _recip_id = value
            End Set
        End Property

        Public Property recip_data As Date
            Get
                Return _recip_data
            End Get
            Set(value As Date)
                _recip_data = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("nrB")>
        Public Property ReceiptCount As Integer
            Get
                Return _receiptCount
            End Get
            Set(value As Integer)
                _receiptCount = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("totB")>
        Public Property Total As Decimal
            Get
                Return _total
            End Get
            Set(value As Decimal)
                _total = value
            End Set
        End Property

        ''' <summary>
        ''' Also stored under its property name. Each value is a ReceiptLine subdocument keyed by
        ''' the dictionary's string key.
        ''' </summary>
        Public Property coteZ As SortedDictionary(Of String, ReceiptLine)
            Get
                Return _coteZ
            End Get
            Set(value As SortedDictionary(Of String, ReceiptLine))
                _coteZ = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("pl")>
        Public Property PaymentLines As SortedDictionary(Of String, Decimal)
            Get
                Return _payments
            End Get
            Set(value As SortedDictionary(Of String, Decimal))
                _payments = value
            End Set
        End Property

        ''' <summary>
        ''' BsonIgnore keeps this computed value out of storage, so it is neither written nor
        ''' expected on read.
        ''' </summary>
        <MongoDB.Bson.Serialization.Attributes.BsonIgnore>
        Public ReadOnly Property data_RO As Date
            Get
                ' The driver's default DateTime handling returns Utc-kind values, so stored dates
                ' normally take this branch.
                If (Me.[Date].Kind = DateTimeKind.Utc) Then
                    ' Shifts by the zone's offset including daylight saving; for example, 10:00
                    ' UTC in January becomes 12:00. FindSystemTimeZoneById throws if the zone id
                    ' is not present on the machine.
                    Return TimeZoneInfo.ConvertTime(Me.[Date], TimeZoneInfo.Utc, TimeZoneInfo.FindSystemTimeZoneById("GTB Standard Time"))
                Else
                    ' Local or Unspecified values are returned unchanged, with no conversion.
                    Return Me.[Date]
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same conversion as data_RO, applied to recip_data and likewise excluded from storage.
        ''' </summary>
        <MongoDB.Bson.Serialization.Attributes.BsonIgnore>
        Public ReadOnly Property recip_data_RO As Date
            Get
                If (Me.recip_data.Kind = DateTimeKind.Utc) Then
                    Return TimeZoneInfo.ConvertTime(Me.recip_data, TimeZoneInfo.Utc, TimeZoneInfo.FindSystemTimeZoneById("GTB Standard Time"))
                Else
                    Return Me.recip_data
                End If
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds the two decimal amounts for one coteZ entry. The second amount is stored under the
    ''' element name tva.
    ''' </summary>
    Public Class ReceiptLine
        Private _valOp As Decimal
        Private _vat As Decimal

        ''' <summary>
        ''' A parameterless constructor lets the driver instantiate the class during deserialization
        ''' before it sets the properties.
        ''' </summary>
        Public Sub New()
            valOp = 0D
            Vat = 0D
        End Sub

        Public Property valOp As Decimal
            Get
                Return _valOp
            End Get
            Set(value As Decimal)
                _valOp = value
            End Set
        End Property

        <MongoDB.Bson.Serialization.Attributes.BsonElement("tva")>
        Public Property Vat As Decimal
            Get
                Return _vat
            End Get
            Set(value As Decimal)
                _vat = value
            End Set
        End Property
    End Class

End Class
