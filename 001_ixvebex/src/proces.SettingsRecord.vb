' Defines the settings record that the MongoDB driver stores as one document. oSy holds
' application-wide options, keyed collections of users, tokens and other entries, filename
' templates and folder paths. oSab and oUser are value types that oSy embeds. The BSON attributes
' decide how each member is serialized, so renaming a property changes its stored field name and
' older documents stop mapping onto it. Every string and collection has an initializer, so fields
' absent from a stored document keep these defaults instead of Nothing.
Imports System.Math
Imports System.Data.OleDb
Imports System.Net.Mail
Imports ExcelLibrary.BinaryFileFormat
Imports System.Security.Cryptography
Imports System.Web.HttpUtility
Imports MongoDB.Driver
Imports MongoDB.Driver.Builders
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes
Imports itSharp = iTextSharp.text
Imports System.Threading.Thread
Imports WK.Libraries.BetterFolderBrowserNS
Imports tdAnrol
Imports eFact.efact

Partial Public Class proces

    Public Class oSy
        ''' <summary>
        ''' With an Integer key defaulting to 0, any instance saved without assigning _id maps to
        ''' the document whose key is 0.
        ''' </summary>
        <BsonId>
        Public Property _id As Integer = 0
        ''' <summary>
        ''' ArrayOfArrays stores each entry as a two-element key/value array instead of a
        ''' sub-document field, so keys are not bound by BSON field-name rules such as a leading $.
        ''' </summary>
        <BsonDictionaryOptions(MongoDB.Bson.Serialization.Options.DictionaryRepresentation.ArrayOfArrays)>
        Public Property users As Dictionary(Of String, oUser) = New Dictionary(Of String, oUser)()
        ''' <summary>
        ''' Without a dictionary option this uses the default document representation, where each
        ''' key becomes a field name of an embedded document; htmsg below is stored the same way.
        ''' </summary>
        Public Property tokens As Dictionary(Of String, oTkn) = New Dictionary(Of String, oTkn)()
        ''' <summary>
        ''' SortedDictionary keeps keys ordered in memory, so entries come back sorted after loading
        ''' whatever order they were stored in.
        ''' </summary>
        <BsonDictionaryOptions(MongoDB.Bson.Serialization.Options.DictionaryRepresentation.ArrayOfArrays)>
        Public Property acsig As SortedDictionary(Of String, oAcs) = New SortedDictionary(Of String, oAcs)()

        Public Property htmsg As Dictionary(Of String, oHtm) = New Dictionary(Of String, oHtm)()
        <BsonDictionaryOptions(MongoDB.Bson.Serialization.Options.DictionaryRepresentation.ArrayOfArrays)>
        Public Property titulari As Dictionary(Of String, oTitular) = New Dictionary(Of String, oTitular)()
        ''' <summary>
        ''' Brace tokens are placeholders and backslashes are Windows path separators, so each
        ''' template yields a path nested under a {NUM} folder and then a {LUA} folder.
        ''' </summary>
        Public Property formdecl As String = "{NUM}\{LUA}\{TIP}\{CIF} {TIP} {LUA} {UID}_Declaratie"
        Public Property formrecp As String = "{NUM}\{LUA}\{TIP}\{CIF} {TIP} {LUA} {UID}_Recipisa"
        Public Property formspvf As String = "{NUM}\{LUA}\{TIP}\{CIF} {DAT} {DES} {UID}_SPV"
        ''' <summary>
        ''' Invoices and transports sit under fixed FACTURI and TRANSPORT folders instead of a {TIP}
        ''' folder, with their tokens joined by underscores.
        ''' </summary>
        Public Property formfa As String = "{NUM}\{LUA}\FACTURI\{TIP}_{NR}_{DAT}_{UID}_Factura"
        Public Property formtr As String = "{NUM}\{LUA}\TRANSPORT\{NR}_{DAT}_{UID}_Transport"

        Public Property efatest As Boolean = False 'optiuni efactura
        Public Property autoexpf As Boolean = False
        Public Property ie_folder As String = ""
        Public Property ie_tip As Integer = 0
        Public Property ie_luna_start As String = ""
        Public Property ie_luna_stop As String = ""

        ''' <summary>
        ''' Dates start at DateTime.MinValue, so any comparison reads an unset date as the earliest
        ''' possible one.
        ''' </summary>
        Public Property ie_data As Date = DateTime.MinValue
        Public Property ie_cifs As List(Of Long) = New List(Of Long)()
        Public Property folddump As String = ""   'pentru dump automat
        Public Property lastdump As Date = DateTime.MinValue
        Public Property dumperr As String = ""
        Public Property perddump As Integer = 0
        Public Property daysdump As Integer = 10

        Public Property anyeamef As Boolean = True
        Public Property noeaprob As Boolean = True
        Public Property replamef As Boolean = False
        Public Property trexart As Boolean = False

        Public Property sfolder As String = ""
        Public Property tfolder As String = ""
        Public Property iofolder As String = ""

        Public Property verifde As Boolean = True
        Public Property verif394 As Boolean = False
        Public Property savedit As Boolean = False
        Public Property delayuz As Boolean = False
        Public Property delderr As Boolean = False
        Public Property thepr As Boolean = False
        Public Property theprmm As Integer = 48

        Public Property firecip As Boolean = True
        Public Property etcumul As Integer = 0

        Public Property lsngtva As Boolean = False
        Public Property vtvaeml As Boolean = False
        Public Property plluna As Boolean = False
        Public Property plnozero As Boolean = False
        Public Property fistrict As Boolean = False
        Public Property extpdfs As Boolean = True 'extrage fisiere(pdfs)
        Public Property extxmls As Boolean = True 'extrage fisiere(xmls)
        Public Property extzips As Boolean = True 'extrage fisiere(zips)
        Public Property pasvcui As Boolean = False

        Public Property onrcuser As String = ""
        Public Property onrcpass As String = ""
        ''' <summary>
        ''' Holds oSab entries, each pairing a name with a stored file reference.
        ''' </summary>
        Public Property sabs As List(Of oSab) = New List(Of oSab)()

    End Class

    Public Class oSab
        ''' <summary>
        ''' An explicit parameterless constructor lets the deserializer create the instance before
        ''' it fills in the properties.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property name As String = ""
        ''' <summary>
        ''' An ObjectId reference, the id type GridFS assigns to stored files; it has no
        ''' initializer, so it keeps the type's default until set.
        ''' </summary>
        Public Property file_DOCX As ObjectId
    End Class

    Partial Public Class oUser
        Public Property imp As Boolean = False
        Public Property nume As String = ""
        Public Property email As String = ""
        Public Property auth As Boolean = True
        Public Property emailuser As String = ""
        Public Property emailpass As String = ""
        Public Property smtp As String = ""
        ''' <summary>
        ''' Ports are strings with the usual defaults, 587 for SMTP submission and 993 for IMAP over
        ''' TLS.
        ''' </summary>
        Public Property smtpport As String = "587"
        Public Property imap As String = ""
        Public Property imapport As String = "993"
        ''' <summary>
        ''' A public field would be mapped by default like a property, so BsonIgnore keeps this live
        ''' connection object out of the stored document.
        ''' </summary>
        <BsonIgnore>
        Public imapclient As MailKit.Net.Imap.ImapClient = Nothing
        Public Property replyto As String = ""
        Public Property adrsbcc As String = ""
        Public Property etlimz As Integer = 0
        Public Property etlimh As Integer = 0
        Public Property etlimm As Integer = 0
        Public Property smsgw As String = ""
        Public Property smsuser As String = ""
        Public Property smspass As String = ""
        Public Property smssender As String = "BelriLix"

        Public Property vde As Boolean = True
        Public Property vdh As Boolean = True
        Public Property vfa As Boolean = True
        Public Property vtr As Boolean = True
        Public Property vsp As Boolean = True
        Public Property vac As Boolean = True
        Public Property vcf As Boolean = True
        Public Property vmf As Boolean = True
        Public Property vem As Boolean = True
        Public Property vet As Boolean = True
        Public Property vup As Boolean = True
    End Class

End Class
