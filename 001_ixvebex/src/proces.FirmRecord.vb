Partial Public Class proces

    ''' <summary>
    ''' One stored record per served company. Every list and dictionary starts empty, so a new
    ''' record never holds Nothing in them.
    ''' </summary>
    <Serializable> Public Class oCf
        ''' <summary>
        ''' This Int64 is the MongoDB document key. A second insert with the same value is rejected,
        ''' so only one record can keep the default 0.
        ''' </summary>
        <MongoDB.Bson.Serialization.Attributes.BsonId>
        Public Property _id As Int64 = 0
        Public Property tiptva As Integer = 0
        Public Property firma As String = ""
        Public Property ali As String = ""
        Public Property adresa As String = ""
        Public Property cp As String = ""
        Public Property regcom As String = ""
        Public Property rep As String = ""
        Public Property repfun As String = ""
        Public Property grupa As String = ""
        Public Property res As String = ""
        Public Property obs As String = ""

        Public Property nropfv As Integer = 1

        Public Property suopfv As Boolean = True

        '-- true, cand o folosim, false cand avem obiect de exceptie.
        Public Property estopfv As Boolean = False

        '-- false cand emitem, true cand descarcam din e-factura (vorbim de facturi primite)
        Public Property tpdopfv As Boolean = False
        Public Property tipopfv As String = "FV"

        Public Property trez As String = ""

        Public Property iban As New List(Of String)
        Public Property email As String = ""
        Public Property emaildecl As String = ""
        Public Property tel As String = ""
        Public Property cert As String = ""
        Public Property activa As Boolean = True
        Public Property spv As Boolean = False
        Public Property efa As Boolean = True
        Public Property etr As Boolean = True
        '--- facturi Plati
        Public Property epl As Boolean = False
        Public Property epl_luna As String = ""
        '--- facturi Stornare Plati
        Public Property stp As Boolean = False
        Public Property stp_luna As String = ""
        '--- sincronizare, descarcare automata
        Public Property spv_ult As Date = Nothing
        Public Property spv_try As Date = Nothing

        Public Property sfa_ult As Date = Nothing

        Public Property efa_ult As Date = Nothing
        Public Property efa_try As Date = Nothing
        '--- sincronizare, descarcare transportator / data ultima sincronizare
        Public Property etr_ult As Date = Nothing
        Public Property etr_try As Date = Nothing


        Public Property caen As Integer = 0
        Public Property vector As New List(Of oVect)

        '--- semnal: actualizat pentru ultima oara @ data
        Public Property semnal As Date = Nothing

        '--- trezorerie / credentiale acces
        '- nr ord reg com sau str cerere inreg / folosita ulterior pt cod rep si nr inmatriculare
        Public Property onrcse As String = ""
        Public Property ctrs As New List(Of oCtr)

        '--- trezorerie / variabile pt apeluri rapoarte OP
        <MongoDB.Bson.Serialization.Attributes.BsonDictionaryOptions(MongoDB.Bson.Serialization.Options.DictionaryRepresentation.ArrayOfDocuments)>
        Public Property vars As New SortedDictionary(Of String, String)

        '--- lista parteneri frecv
        Public Property prts As New List(Of String)

        '--- lista emailuri cc frecv
        Public Property emls As New List(Of String)

        '--- lista facturi emise / email beneficiar
        Public Property emailfi As New Dictionary(Of String, String)

        '--- abonamente lunare // creare automata facturi
        <MongoDB.Bson.Serialization.Attributes.BsonDictionaryOptions(MongoDB.Bson.Serialization.Options.DictionaryRepresentation.ArrayOfDocuments)>
        Public Property abos As New SortedDictionary(Of String, oAbo)

        '--- us.name - daca setat / client furnizor exclus - vede doar facturile lui
        Public Property usn As String = ""
    End Class

    <Serializable> Public Class oVect
        Public Property cat As Integer = 0 '-- voi genera o noua factura pentru ...
        Public Property obe As String = "" '-- obe = denumire factura (denumire produs) ex. administrare aplicatii
        Public Property nue As String = "" '-- nue = nume unitate // numar / suma
        Public Property per As Integer = 1
        Public Property ter As Integer = 0
        Public Property tes As Integer = 0

        Public Property luna_start As String = ""

        Public Property luna_stop As String = ""
        Public Property nec As Boolean = True
    End Class

    ''' <summary>
    ''' This is one treasury account. A company keeps any number of them in ctrs, each with its own
    ''' email.
    ''' </summary>
    <Serializable> Public Class oCtr
        Public Property tip As String = ""
        Public Property cui_p As Int64 = 0
        Public Property ctr As String = "" '-- numar cont
        Public Property ord As String = "" '-- ordonator cont trez
        Public Property des As String = "" '-- denumirea contului
        Public Property email As String = "" '-- email asociat cont
    End Class

    '--generator facturi automate 
    Public Class oAbo
        Public Property furnizor As Long = 0
        Public Property nume As String = ""
        ''' <summary>
        ''' This amount is in the currency named by mon, which defaults to RON. Each oAct carries
        ''' its own amount and currency pair.
        ''' </summary>
        Public Property val As Decimal = 0
        Public Property mon As String = "RON"
        Public Property avans As Boolean = False '-- emite automat factura pentru perioada urmatoare
        Public Property per As Integer = 1 '-- facturare lunara
        Public Property zi As Integer = 15 '-- facturare lunara
        Public Property ter As Integer = 30 '-- termen plata

        Public Property luna_start As String = ""
        Public Property luna_stop As String = ""

        '--- ultima generare verificata
        Public Property ult_luna As String = ""

        Public Property acts As New List(Of oAct)
    End Class

    Public Class oAct
        Public Property nume As String = ""
        Public Property val As Decimal = 0
        Public Property mon As String = "RON"
        Public Property um As String = "buc"
        Public Property per As Integer = 0
        Public Property zi As Integer = 2

        ''' <summary>
        ''' Date.Today is read when the object is built. A new item takes its creation day, and a
        ''' stored item that lacks this field takes the day it is loaded.
        ''' </summary>
        Public Property data As Date = Date.Today
        Public Property sarcl As Boolean = False 'tem. facturarea ptr lunile in care actul mai are facturi de emis
        Public Property notif As Boolean = False 'notificare prin email furnizor ca ratele au expirat

        Public Property ult_luna As String = ""
    End Class
End Class
