' Builds and edits a road-transport notification in a form and turns it into an eTransport XML
' document. The goods grid (DataGridView3) is edited through a side panel: the modify handler
' copies a row into the panel fields and snapshots its amounts in oldline; the quantity handler
' rescales weights and value from that snapshot; the save handler writes the fields back as
' formatted strings. savexml walks the header fields, the goods, documents and
' previous-notification grids, and the route controls into an in-memory UTF-8 XML stream. That
' stream is then either stored in MongoDB GridFS with a matching "tr" record, or copied to a file
' chosen by the export button.
Imports ixvebex.proces
Imports System.IO
Imports System.Xml
Imports MongoDB.Driver
Imports MongoDB.Driver.GridFS
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Bson

Imports ixvebex.proces.oDec


Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads the clicked goods row (index myClickRow3) into the edit panel, so myClickRow3 must
    ''' point at an existing row before this runs.
    ''' </summary>
    Private Sub ModificabunTransportat_Click(sender As Object, e As EventArgs) Handles ModificabunTransportat.Click
        With DataGridView3.Rows(myClickRow3)
            denumireMarfa.Text = .Cells("col_denumireMarfa").Value
            codTarifar.Text = .Cells("col_codTarifar").Value
            ' If the stored purpose code leaves no usable selection, the next line falls back to
            ' the first list entry.
            codScopOperatiune.SelectedValue = .Cells("col_codScopOperatiune").Value
            If codScopOperatiune.SelectedValue = "" Then codScopOperatiune.SelectedIndex = 0
            ' Cells hold strings written with "F2" and nfi by the save handler, so they are parsed
            ' back with the same nfi to round-trip the decimal separator. Setting cantitate here
            ' raises cantitate_ValueChanged with the previous oldline, but the next lines
            ' overwrite whatever that rescaled.
            cantitate.Value = Decimal.Parse(.Cells("col_cantitate").Value, nfi)
            codUnitateMasura.SelectedValue = .Cells("col_codUnitateMasura").Value
            greutateNeta.Value = Decimal.Parse(.Cells("col_greutateNeta").Value, nfi)
            greutateBruta.Value = Decimal.Parse(.Cells("col_greutateBruta").Value, nfi)
            valoareLeiFaraTva.Value = Decimal.Parse(.Cells("col_valoareLeiFaraTva").Value, nfi)
            refDeclarantMarfa.Text = .Cells("col_refDeclarant").Value
        End With

        ' The snapshot is taken only after every field is set, so later quantity changes scale
        ' from this row's own values.
        With oldline
            .cantitate = cantitate.Value
            .greutateBruta = greutateBruta.Value
            .greutateNeta = greutateNeta.Value
            .valoareLeiFaraTva = valoareLeiFaraTva.Value
        End With

        PanelbunuriTransportate.Visible = True

    End Sub

    ''' <summary>
    ''' Removes the clicked row and then runs fld_TextChanged on the grid, the same call the save
    ''' handler makes after a row changes.
    ''' </summary>
    Private Sub StergebunTransportat_Click(sender As Object, e As EventArgs) Handles StergebunTransportat.Click
        DataGridView3.Rows.RemoveAt(myClickRow3)
        fld_TextChanged(DataGridView3, EventArgs.Empty)
    End Sub

    Private Sub btnSavebunTransportat_Click(sender As Object, e As EventArgs) Handles btnSavebunTransportat.Click

        ' And rather than AndAlso is used, so every fld_TextChanged check runs even after an
        ' earlier one returns false. The row is written only when all seven return true.
        If fld_TextChanged(denumireMarfa, EventArgs.Empty) And fld_TextChanged(codTarifar, EventArgs.Empty) And fld_TextChanged(cantitate, EventArgs.Empty) And fld_TextChanged(codUnitateMasura, EventArgs.Empty) And fld_TextChanged(greutateNeta, EventArgs.Empty) And fld_TextChanged(greutateBruta, EventArgs.Empty) And fld_TextChanged(valoareLeiFaraTva, EventArgs.Empty) Then
            ' A value of -1 marks a new item. The index is set to the current count before Add, so
            ' with 3 rows it becomes 3, which is the row Add appends.
            If myClickRow3 = -1 Then
                myClickRow3 = DataGridView3.Rows.Count
                DataGridView3.Rows.Add()
            End If

            With DataGridView3.Rows(myClickRow3)
                .Cells("col_denumireMarfa").Value = denumireMarfa.Text.Trim
                .Cells("col_codTarifar").Value = codTarifar.Text.Trim
                .Cells("col_codScopOperatiune").Value = codScopOperatiune.SelectedValue
                ' Amounts are stored as two-decimal strings with nfi, for example 12.5 becomes
                ' "12.50". savexml copies these strings into the XML unchanged.
                .Cells("col_cantitate").Value = cantitate.Value.ToString("F2", nfi)
                .Cells("col_codUnitateMasura").Value = codUnitateMasura.SelectedValue
                ' Both the unit code and its display text are kept. Only the code is exported.
                .Cells("col_codUnitateMasuraText").Value = codUnitateMasura.Text
                .Cells("col_greutateNeta").Value = greutateNeta.Value.ToString("F2", nfi)
                .Cells("col_greutateBruta").Value = greutateBruta.Value.ToString("F2", nfi)
                .Cells("col_valoareLeiFaraTva").Value = valoareLeiFaraTva.Value.ToString("F2", nfi)
                .Cells("col_refDeclarant").Value = refDeclarantMarfa.Text.Trim
            End With

            PanelbunuriTransportate.Visible = False

            fld_TextChanged(DataGridView3, EventArgs.Empty)

        End If
    End Sub

    ''' <summary>
    ''' Hides the panel without touching the grid, so edits made in the fields are discarded.
    ''' </summary>
    Private Sub btnCancelbunTransportat_Click(sender As Object, e As EventArgs) Handles btnCancelbunTransportat.Click
        PanelbunuriTransportate.Visible = False
    End Sub

    ''' <summary>
    ''' Scales the dependent amounts proportionally to the new quantity, using the oldline snapshot
    ''' as the ratio base.
    ''' </summary>
    Private Sub cantitate_ValueChanged(sender As Object, e As EventArgs) Handles cantitate.ValueChanged
        ' recalculam valorile, ceva in genu' = formula de la valoare / cantitate * cantitate modificata
        With oldline
            ' The guard skips scaling when the snapshot quantity is zero, which avoids dividing by
            ' zero. In that case the weights and value keep whatever the user typed.
            If (.cantitate > 0) Then
                ' Example: the snapshot has cantitate 10 and greutateNeta 50. Changing the
                ' quantity to 4 gives 4 * 50 / 10 = 20. Because oldline is not updated, repeated
                ' changes always scale from the original row.
                greutateNeta.Value = cantitate.Value * .greutateNeta / .cantitate
                greutateBruta.Value = cantitate.Value * .greutateBruta / .cantitate
                valoareLeiFaraTva.Value = cantitate.Value * .valoareLeiFaraTva / .cantitate
            End If
        End With

    End Sub

    Private Sub btnImportXML_Click(sender As Object, e As EventArgs) Handles btnImportXML.Click
        Dim myFileDialog As New OpenFileDialog With {
        .CheckFileExists = True,
        .CheckPathExists = True,
        .Filter = "Fișier XML|*.xml",
        .Title = "Importă transport XML"
        }
        ' recalcul runs only after loadfromXML has filled the form from the loaded document.
        If myFileDialog.ShowDialog() = DialogResult.OK Then
            Dim xmlDoc As XmlDocument = New XmlDocument
            xmlDoc.Load(myFileDialog.FileName)
            loadfromXML(xmlDoc)
            recalcul()
        End If
    End Sub

    Private Sub btnExportXML_Click(sender As Object, e As EventArgs) Handles btnExportXML.Click
        Dim myFileDialog1 As New SaveFileDialog With {
        .CheckPathExists = True,
        .OverwritePrompt = True,
        .FileName = Form1.pr.str_firma(refDeclarant.Text.Trim + "_" + dataTransport.Value.ToString("yyyy-MM-dd") + ".xml"),
        .Filter = "Fișier XML|*.xml",
        .Title = "Exportă transport XML"
        }

        ' Passing a path makes savexml write a file instead of storing to the database.
        If myFileDialog1.ShowDialog() = DialogResult.OK Then savexml(myFileDialog1.FileName)


    End Sub

    ''' <summary>
    ''' With an empty f, the XML is stored in MongoDB along with the transport record. Otherwise it
    ''' is written to the file at path f.
    ''' </summary>
    Private Sub savexml(Optional ByVal f As String = "")
        Using mstream As New MemoryStream()
            ' UTF8Encoding(False) writes no byte order mark, so the saved or uploaded bytes start
            ' directly with the XML declaration.
            Dim xmlwriter As XmlTextWriter = New XmlTextWriter(mstream, New Text.UTF8Encoding(False))
            xmlwriter.Formatting = Formatting.Indented
            xmlwriter.WriteStartDocument()

            xmlwriter.WriteStartElement("eTransport", "")
            ' These attributes declare the default namespace and the xsi prefix on the root
            ' element.
            xmlwriter.WriteAttributeString("xmlns", "mfp:anaf:dgti:eTransport:declaratie:v2")
            xmlwriter.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")

            xmlwriter.WriteAttributeString("codDeclarant", codDeclarant.Text.Trim)
            If refDeclarant.Text <> "" Then xmlwriter.WriteAttributeString("refDeclarant", refDeclarant.Text.Trim)
            ' The post-incident flag is written as "D" only when checked. Otherwise the attribute
            ' is absent.
            If declPostAvarie.Checked Then xmlwriter.WriteAttributeString("declPostAvarie", "D")

            xmlwriter.WriteStartElement("notificare", "")

            ' Elements nest as eTransport, then notificare, then every section below. Notificare
            ' is closed near the end, before the root is closed.
            xmlwriter.WriteAttributeString("codTipOperatiune", codTipOperatiune.SelectedValue)
            If corectieUIT.Text <> "" Then
                xmlwriter.WriteStartElement("corectie", "")
                xmlwriter.WriteAttributeString("uit", corectieUIT.Text.Trim)
                xmlwriter.WriteEndElement()
            End If

            ' One bunuriTransportate element is written per goods row, in grid order. Optional
            ' attributes are skipped when their cell is an empty string.
            For i As Integer = 0 To DataGridView3.Rows.Count - 1
                With DataGridView3.Rows(i)
                    xmlwriter.WriteStartElement("bunuriTransportate", "")

                    If .Cells("col_codTarifar").Value <> "" Then xmlwriter.WriteAttributeString("codTarifar", .Cells("col_codTarifar").Value)

                    xmlwriter.WriteAttributeString("denumireMarfa", .Cells("col_denumireMarfa").Value)
                    xmlwriter.WriteAttributeString("codScopOperatiune", .Cells("col_codScopOperatiune").Value)
                    xmlwriter.WriteAttributeString("cantitate", .Cells("col_cantitate").Value)
                    xmlwriter.WriteAttributeString("codUnitateMasura", .Cells("col_codUnitateMasura").Value)

                    If .Cells("col_greutateNeta").Value <> "" Then xmlwriter.WriteAttributeString("greutateNeta", .Cells("col_greutateNeta").Value)

                    xmlwriter.WriteAttributeString("greutateBruta", .Cells("col_greutateBruta").Value)

                    If .Cells("col_valoareLeiFaraTva").Value <> "" Then xmlwriter.WriteAttributeString("valoareLeiFaraTva", .Cells("col_valoareLeiFaraTva").Value)
                    If .Cells("col_refDeclarant").Value <> "" Then xmlwriter.WriteAttributeString("refDeclarant", .Cells("col_refDeclarant").Value)

                    xmlwriter.WriteEndElement()
                End With
            Next

            xmlwriter.WriteStartElement("partenerComercial", "")
            xmlwriter.WriteAttributeString("codTara", partenerComercialcodTara.SelectedValue)
            If partenerComercialcod.Text <> "" Then xmlwriter.WriteAttributeString("cod", partenerComercialcod.Text.Trim)
            xmlwriter.WriteAttributeString("denumire", partenerComercialdenumire.Text.Trim)
            xmlwriter.WriteEndElement()

            xmlwriter.WriteStartElement("dateTransport", "")
            xmlwriter.WriteAttributeString("nrVehicul", nrVehicul.Text.Trim)
            If nrRemorca1.Text <> "" Then xmlwriter.WriteAttributeString("nrRemorca1", nrRemorca1.Text.Trim)
            If nrRemorca2.Text <> "" Then xmlwriter.WriteAttributeString("nrRemorca2", nrRemorca2.Text.Trim)

            xmlwriter.WriteAttributeString("codTaraOrgTransport", codTaraOrgTransport.SelectedValue)
            If codOrgTransport.Text <> "" Then xmlwriter.WriteAttributeString("codOrgTransport", codOrgTransport.Text.Trim)
            xmlwriter.WriteAttributeString("denumireOrgTransport", denumireOrgTransport.Text.Trim)
            xmlwriter.WriteAttributeString("dataTransport", dataTransport.Value.ToString("yyyy-MM-dd"))
            xmlwriter.WriteEndElement()

            xmlwriter.WriteStartElement("locStartTraseuRutier", "")
            ' Exactly one start location form is written, in this order of preference: the codPtf
            ' code, then the customs office code, then a full locatie address with its optional
            ' parts.
            If StartcodPtf.SelectedValue <> "" Then
                xmlwriter.WriteAttributeString("codPtf", StartcodPtf.SelectedValue)
            ElseIf StartcodBirouVamal.SelectedValue <> "" Then
                xmlwriter.WriteAttributeString("codBirouVamal", StartcodBirouVamal.SelectedValue)
            Else
                xmlwriter.WriteStartElement("locatie", "")
                xmlwriter.WriteAttributeString("codJudet", StartcodJudet.SelectedValue)
                xmlwriter.WriteAttributeString("denumireLocalitate", StartdenumireLocalitate.Text.Trim)
                xmlwriter.WriteAttributeString("denumireStrada", StartdenumireStrada.Text.Trim)
                If StartcodPostal.Text <> "" Then xmlwriter.WriteAttributeString("codPostal", StartcodPostal.Text.Trim)
                If Startnumar.Text <> "" Then xmlwriter.WriteAttributeString("numar", Startnumar.Text.Trim)
                If Startbloc.Text <> "" Then xmlwriter.WriteAttributeString("bloc", Startbloc.Text.Trim)
                If Startscara.Text <> "" Then xmlwriter.WriteAttributeString("scara", Startscara.Text.Trim)
                If Startetaj.Text <> "" Then xmlwriter.WriteAttributeString("etaj", Startetaj.Text.Trim)
                If Startapartament.Text <> "" Then xmlwriter.WriteAttributeString("apartament", Startapartament.Text.Trim)
                If StartalteInfo.Text <> "" Then xmlwriter.WriteAttributeString("alteInfo", StartalteInfo.Text.Trim)
                xmlwriter.WriteEndElement()
            End If
            xmlwriter.WriteEndElement()

            xmlwriter.WriteStartElement("locFinalTraseuRutier", "")
            ' The end location follows the same precedence as the start location: codPtf, then
            ' customs office, then a detailed address.
            If FinalcodPtf.SelectedValue <> "" Then
                xmlwriter.WriteAttributeString("codPtf", FinalcodPtf.SelectedValue)
            ElseIf FinalcodBirouVamal.SelectedValue <> "" Then
                xmlwriter.WriteAttributeString("codBirouVamal", FinalcodBirouVamal.SelectedValue)
            Else
                xmlwriter.WriteStartElement("locatie", "")
                xmlwriter.WriteAttributeString("codJudet", FinalcodJudet.SelectedValue)
                xmlwriter.WriteAttributeString("denumireLocalitate", FinaldenumireLocalitate.Text.Trim)
                xmlwriter.WriteAttributeString("denumireStrada", FinaldenumireStrada.Text.Trim)
                If FinalcodPostal.Text <> "" Then xmlwriter.WriteAttributeString("codPostal", FinalcodPostal.Text.Trim)
                If Finalnumar.Text <> "" Then xmlwriter.WriteAttributeString("numar", Finalnumar.Text.Trim)
                If Finalbloc.Text <> "" Then xmlwriter.WriteAttributeString("bloc", Finalbloc.Text.Trim)
                If Finalscara.Text <> "" Then xmlwriter.WriteAttributeString("scara", Finalscara.Text.Trim)
                If Finaletaj.Text <> "" Then xmlwriter.WriteAttributeString("etaj", Finaletaj.Text.Trim)
                If Finalapartament.Text <> "" Then xmlwriter.WriteAttributeString("apartament", Finalapartament.Text.Trim)
                If FinalalteInfo.Text <> "" Then xmlwriter.WriteAttributeString("alteInfo", FinalalteInfo.Text.Trim)
                xmlwriter.WriteEndElement()
            End If
            xmlwriter.WriteEndElement()

            For i As Integer = 0 To DataGridView2.Rows.Count - 1
                With DataGridView2.Rows(i)
                    xmlwriter.WriteStartElement("documenteTransport", "")
                    xmlwriter.WriteAttributeString("tipDocument", .Cells("col_tipDocument").Value)
                    If .Cells("col_numarDocument").Value <> "" Then xmlwriter.WriteAttributeString("numarDocument", .Cells("col_numarDocument").Value)
                    xmlwriter.WriteAttributeString("dataDocument", .Cells("col_dataDocument").Value)
                    If .Cells("col_observatii").Value <> "" Then xmlwriter.WriteAttributeString("observatii", .Cells("col_observatii").Value)
                    xmlwriter.WriteEndElement()
                End With
            Next

            ' modificare sau anulare
            Dim x() As String = {"10", "12", "14", "20", "22", "24"}
            ' Previous notification references are emitted only for the operation codes listed in
            ' x. For any other type, the rows in DataGridView1 are ignored.
            If Array.IndexOf(x, codTipOperatiune.SelectedValue) >= 0 Then
                For i As Integer = 0 To DataGridView1.Rows.Count - 1
                    With DataGridView1.Rows(i)
                        xmlwriter.WriteStartElement("notificareAnterioara", "")
                        xmlwriter.WriteAttributeString("uit", .Cells("col_notificareAnterioaraUIT").Value)
                        If .Cells("col_notificareAnterioararefDeclarant").Value <> "" Then xmlwriter.WriteAttributeString("refDeclarant", .Cells("col_notificareAnterioararefDeclarant").Value)
                        If .Cells("col_notificareAnterioaraobservatii").Value <> "" Then xmlwriter.WriteAttributeString("observatii", .Cells("col_notificareAnterioaraobservatii").Value)
                        xmlwriter.WriteEndElement()
                    End With
                Next
            End If
            xmlwriter.WriteEndElement()

            xmlwriter.WriteEndElement()
            xmlwriter.WriteEndDocument()

            ' Flush pushes buffered output into the MemoryStream. Rewinding it is needed so the
            ' upload or the file copy reads from the first byte.
            xmlwriter.Flush()
            mstream.Position = 0

            If f = "" Then
                With myTr
                    ' A new ObjectId is generated when the record still has Form1.pr.Object0 as
                    ' its id, or when it is a copy. The upsert below then inserts a new document
                    ' instead of replacing an existing one.
                    If ._id = Form1.pr.Object0 Or iscopy = True Then ._id = ObjectId.GenerateNewId
                    If iscopy = True Then .recip_data = DateTime.Now
                    ' For corrections, the stored file name becomes "corectie_" followed by the
                    ' UIT being corrected.
                    If iscorectie Then .filename = "corectie_" + Me.corectieUIT.Text

                    .cui = mycui
                    .firma = "?"
                    ' The company name is looked up in the "cf" collection by the record's cui. If
                    ' no document matches, firma stays "?".
                    Dim mycf = Form1.pr.db.GetCollection(Of proces.oCf)("cf").Find(Builders(Of proces.oCf).Filter.Eq("_id", .cui)).FirstOrDefault
                    If Not IsNothing(mycf) Then .firma = mycf.firma

                    .firma_p = Me.partenerComercialdenumire.Text
                    .firma_t = Me.denumireOrgTransport.Text

                    .tr_ref = Me.refDeclarant.Text
                    ' The vehicle and trailer numbers are joined with spaces and trimmed.
                    ' "AB12CDE" with both trailers empty gives "AB12CDE  ", which trims to
                    ' "AB12CDE".
                    .vehicul = Me.nrVehicul.Text + " " + Me.nrRemorca1.Text + " " + Me.nrRemorca2.Text
                    .vehicul = .vehicul.Trim
                    .tr_tipop = Me.codTipOperatiune.SelectedValue
                    .tr_data = Me.dataTransport.Value
                    .ver = 2
                    ' A new or re-saved record gets stare_tip 1 and the text "Aprobă?", a one-day
                    ' window from now, and zeroed email and recipient fields.
                    .stare_tip = 1
                    .stare_text = "Aprobă?"
                    .time_start = DateTime.Now
                    .time_stop = DateTime.Now.AddDays(1)
                    .recip_id = 0
                    .email_tr_id = Form1.pr.Object0
                    .email_tr_stare = 0

                    .usn = Form1.pr.myUsername


                    Dim gridFS = New GridFSBucket(Form1.pr.db)
                    ' upload a file to MongoDB GridFS
                    .file_XML = gridFS.UploadFromStream(._id.ToString + "_tran.xml", mstream)
                    .file_hash = Form1.pr.gethash(mstream)

                    ' The replace uses upsert, so the record is inserted when no document has this
                    ' _id and replaced when one does.
                    Form1.pr.db.GetCollection(Of proces.oTr)("tr").ReplaceOne(Builders(Of proces.oTr).Filter.Eq("_id", ._id), Me.myTr, New ReplaceOptions With {.IsUpsert = True})
                End With

            Else ' save to file
                Try
                    ' FileMode.Create truncates an existing file. Any failure opening or writing
                    ' is reported through Form1.pr.probleme with its message and is not rethrown.
                    Using fileStream As FileStream = New FileStream(f, FileMode.Create, FileAccess.Write)
                        mstream.CopyTo(fileStream)
                    End Using
                Catch ex As Exception
                    Form1.pr.probleme(ex.Message)
                End Try
            End If
        End Using
    End Sub

    ''' <summary>
    ''' oLine holds one goods line's fields with the same names as the grid columns. Amounts default
    ''' to zero and the unit code defaults to "H87".
    ''' </summary>
    Private Class oLine
        Public codTarifar As String = ""
        Public denumireMarfa As String = ""
        Public codScopOperatiune As String = ""
        Public cantitate As Decimal = 0
        Public codUnitateMasura As String = "H87"
        Public codUnitateMasuraText As String = ""
        Public greutateNeta As Decimal = 0
        Public greutateBruta As Decimal = 0
        Public valoareLeiFaraTva As Decimal = 0
        Public refDeclarant As String = ""
    End Class

    ''' <summary>
    ''' oFi holds a company record as plain fields: a result string, a removal flag, the tax code,
    ''' the name, a full address, and the separate address parts. Every string defaults to empty.
    ''' </summary>
    Private Class oFi
        Public rez As String = ""
        Public radiere As Boolean = False
        Public cui As String = ""
        Public firma As String = ""
        Public adresa As String = ""
        Public codJudet As String = ""
        Public denumireLocalitate As String = ""
        Public denumireStrada As String = ""
        Public numar As String = ""
        Public bloc As String = ""
        Public scara As String = ""
        Public etaj As String = ""
        Public apartament As String = ""
        Public codPostal As String = ""
        Public tip As String = ""
    End Class

End Class
