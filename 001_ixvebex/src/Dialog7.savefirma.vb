Imports MongoDB.Driver
Imports ixvebex.proces

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called from Dialog7_FormClosing on "Yes". The form fields are checked with fld_TextChanged,
    ''' copied back onto myCf (the reverse of loadfirma), and myCf is written to "cf" by _id with
    ''' upsert, so a new company is inserted and an existing one replaced. The vector, variables,
    ''' contracts and activities are already kept in myCf by their own panels. Returns False when
    ''' a field is invalid or the write fails, and the dialog then stays open.
    ''' </summary>
    Private Function savefirma() As Boolean
        Dim ok As Boolean = True
        For Each c As Control In New Control() {fcui, fnume, fali, fadresa, fcp, frep, frepfun, fres, fregcom, fiban, femail, femaildecl, ftel, fcert, fcaen}
            ' Every field is checked, so every invalid marker is shown at once.
            ok = fld_TextChanged(c, EventArgs.Empty) And ok
        Next
        If Not ok Then
            Form1.pr.probleme("Completați corect și complet formularul!")
            Return False
        End If

        myCf._id = Long.Parse(fcui.Text)
        myCf.firma = fnume.Text
        myCf.adresa = fadresa.Text
        myCf.cp = fcp.Text
        myCf.ali = fali.Text
        myCf.regcom = fregcom.Text
        myCf.tiptva = Math.Max(0, ftiptva.SelectedIndex)
        myCf.obs = fobs.Text
        myCf.email = femail.Text
        myCf.emaildecl = femaildecl.Text
        myCf.tel = ftel.Text
        myCf.cert = fcert.Text
        myCf.rep = frep.Text
        myCf.repfun = frepfun.Text
        myCf.grupa = fgrupa.Text
        myCf.res = fres.Text
        myCf.nropfv = fnropfv.Value
        myCf.suopfv = fsuopfv.Checked
        myCf.estopfv = festopfv.Checked
        myCf.tpdopfv = ftpdopfv.Checked
        If Not IsNothing(tipopfv.SelectedValue) Then myCf.tipopfv = tipopfv.SelectedValue
        myCf.activa = factiva.Checked
        myCf.spv = fspv.Checked
        myCf.efa = fefa.Checked
        myCf.etr = fetr.Checked
        myCf.epl = fepl.Checked
        myCf.stp = fstp.Checked
        myCf.caen = Integer.Parse(fcaen.Text)
        ' The treasury list shows "Locality - code", so the code is the text after the last " - ".
        Dim ttt As String = ftrez.Text
        If ttt.Contains(" - ") Then ttt = ttt.Substring(ttt.LastIndexOf(" - ") + 3)
        myCf.trez = If(Form1.pr.trez_id.ContainsKey(ttt), ttt, "")
        myCf.iban = New List(Of String)(fiban.Text.Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries))
        ' Print and e-mail options and the per-type addresses come from the Fisiere grid.
        myCf.prts = New List(Of String)
        myCf.emls = New List(Of String)
        myCf.emailfi = New Dictionary(Of String, String)
        For n As Integer = 0 To DataGridView3.Rows.Count - 1
            Dim r As DataGridViewRow = DataGridView3.Rows(n)
            Dim ptip As String = r.Cells("ptip").Value
            If r.Cells("psel").Value Then myCf.prts.Add(ptip)
            If r.Cells("esel").Value Then myCf.emls.Add(ptip)
            If r.Cells("cemailfi").Value & "" <> "" Then myCf.emailfi(ptip) = r.Cells("cemailfi").Value
        Next
        If myCf.usn = "" Then myCf.usn = Form1.pr.myUsername

        Try
            Form1.pr.db.GetCollection(Of oCf)("cf").ReplaceOne(Builders(Of oCf).Filter.Eq("_id", myCf._id), myCf, New ReplaceOptions With {.IsUpsert = True})
        Catch ex As Exception
            Form1.pr.probleme(ex.Message)
            Return False
        End Try
        Form1.showtabel(False)
        Return True
    End Function
End Class
