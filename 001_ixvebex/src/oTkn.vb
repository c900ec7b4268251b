' Defines a nested record whose stored part is only subiect, pn, expira and oa_share_key. Every
' other member carries BsonIgnore, so the serializer skips it.
Imports System.Security.Cryptography
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization.Attributes
Imports Org.BouncyCastle.X509
Imports iTextSharp.text.pdf.security

Partial Public Class proces
    Public Class oTkn
        Public Property subiect As String = ""
        Public Property pn As String = ""
        <BsonIgnore()> Public pin As String = ""
        Public Property expira As Date = #1/1/2011#

        <BsonIgnore()> Public Property oa_access_token As String = ""
        Public Property oa_share_key As String = ""
        <BsonIgnore()> Public Property oa_expira As Date = Nothing
        <BsonIgnore()> Public Property oa_err As String = "neautentificat"
        <BsonIgnore()> Public Property oa_retry As Date = Nothing

        ''' <summary>
        ''' The key-container parameters, certificate chain and signature object live only in memory
        ''' and are empty again after an instance is read back from storage.
        ''' </summary>
        <BsonIgnore()> Public cspp As CspParameters = Nothing
        <BsonIgnore()> Public chain() As X509Certificate
        <BsonIgnore()> Public externalSignature As IExternalSignature
    End Class
End Class
