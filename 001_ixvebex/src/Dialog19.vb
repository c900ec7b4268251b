Imports System.IO
Imports System.Text
Imports System.Xml
Imports MongoDB.Bson
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports ixvebex.proces

''' <summary>
''' Shows one invoice and lets the user send a text reply about it; the caller must set myFa before
''' the form loads, because Load reads it.
''' </summary>
Public Class Dialog19
    'afisare factura
    Public myFa As oFa

    Private Sub Dialog19_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ffact.Text = myFa.fact_id & " / " & myFa.fact_data.toRomanianTime.tostring("dd.MM.yyyy") & " de la " & myFa.firma_f
    End Sub

    Private Sub btnrasp_Click(sender As Object, e As EventArgs) Handles btnrasp.Click
        ' An empty message does nothing and leaves the dialog open.
        If fmesaj.Text = "" Then
        Else
            Dim f As New MemoryStream
            ' UTF8Encoding(False) writes the XML without a byte-order mark.
            Dim w = New XmlTextWriter(f, New UTF8Encoding(False))
            w.Formatting = Formatting.Indented
            w.WriteStartDocument(True)
            w.WriteStartElement("header", "")
            ' The namespace is written as a plain xmlns attribute on an element started with an
            ' empty namespace.
            w.WriteAttributeString("xmlns", "mfp:anaf:dgti:spv:reqMesaj:v1")
            ' The recip_id of the shown invoice becomes index_incarcare, which ties the reply to
            ' that invoice.
            w.WriteAttributeString("index_incarcare", CStr(myFa.recip_id))
            w.WriteAttributeString("message", fmesaj.Text)
            w.WriteEndElement()
            w.WriteEndDocument()
            w.Flush()
            Dim fs As New GridFSBucket(Form1.pr.db)

            Dim c As IMongoCollection(Of oFa)
            c = Form1.pr.db.GetCollection(Of oFa)("fa")

            ' The reply is a new record, not an update of myFa; it copies only cui from it and
            ' takes the current user name.
            Dim vFa As New oFa With {._id = MongoDB.Bson.ObjectId.GenerateNewId, .cui = myFa.cui, .nou = False, .usn = Form1.pr.myUsername}
            vFa.filename = "raspuns_" & CStr(myFa.recip_id)
            vFa.stare_text = "Așteaptă analiza RASP"
            vFa.time_stop = Date.Now.AddHours(1)
            ' The stream is rewound so the upload reads the XML from its start, and the GridFS id
            ' it returns goes into file_XML.
            f.Position = 0
            vFa.file_XML = fs.UploadFromStream(vFa._id.ToString & "_rasp.xml", f)
            vFa.file_hash = Form1.pr.gethash(f)
            f.Close()
            ' The record is inserted only after the file is stored, so file_XML already holds the
            ' GridFS id.
            c.InsertOne(vFa)
            Me.Close()
        End If
    End Sub
End Class
