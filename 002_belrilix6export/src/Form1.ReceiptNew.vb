Partial Public Class Form1
    Partial Public Class Receipt
        Public Sub New()
            FirmId = 0
            Nui = 0
            ' Date.MinValue has Kind Unspecified, so data_RO and recip_data_RO return it unchanged
            ' instead of shifting it.
            [Date] = Date.MinValue
            ZNumber = 0
            recip_id = 0
            recip_data = Date.MinValue
            ReceiptCount = 0
            Total = 0
            ' A receipt built by this constructor starts with empty line and payment collections,
            ' not Nothing.
            coteZ = New SortedDictionary(Of String, ReceiptLine)
            PaymentLines = New SortedDictionary(Of String, Decimal)
        End Sub
    End Class
End Class
