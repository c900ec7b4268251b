Imports MongoDB.Bson

Partial Public Class proces
    ''' <summary>Code lists read from AppData by proces.UpdateDocs.vb: treasury codes, obligations, declarations, transport operations.</summary>
    Public trez_cdb As New Dictionary(Of String, String)
    Public trez_obl As New Dictionary(Of String, oObl)
    Public decl_cdb As New Dictionary(Of String, String)
    Public tran_tipop As New Dictionary(Of Integer, String)
    ''' <summary>The empty id that marks a record's file as not yet stored.</summary>
    Public id_empty As ObjectId = ObjectId.Empty, oidNull As ObjectId = ObjectId.Empty
    Public minFileXML As ObjectId

    ''' <summary>A VAT mismatch between a company's D394/D390 and its partners' (neconcordante_xls).</summary>
    Public Class oVtva
        Public tip As String = "", cota As String = "", cui As String = "", firma As String = "", luna As String = ""
        Public baza_f As String = "", baza_p As String = "", msg As String = ""
    End Class

    ''' <summary>The data of an F150 registration (Dialog4), handed to f150_bw.</summary>
    Public Class oF150
        Public confirmare As ObjectId
        Public cif As String = "", nume As String = "", adresa As String = "", reprezentant As String = "", functie As String = ""
        Public msg As String = "", ok As Boolean = False
    End Class

    ''' <summary>A run of text on one line of a PDF page, with its baseline's first and last point.</summary>
    Public Class oPDFtxtpos
        Public text As String = "", page As Integer
        Public firstX As Integer, firstY As Integer, lastX As Integer, lastY As Integer
    End Class

    ''' <summary>The period of a subscription's activity, in months.</summary>
    Public Enum oAct_perioada
        Lunar = 1
        Trimestrial = 3
        Semestrial = 6
        Anual = 12
    End Enum

    Partial Public Class fxml
        ''' <summary>An invoice line, merged by name, description, unit and price.</summary>
        Public Class oGi
            Public Name As String, Description As String, unitCode As String
            Public PriceAmount As Decimal, Quantity As Decimal
        End Class
    End Class
End Class
