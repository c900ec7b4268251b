Imports MongoDB.Bson
Imports MongoDB.Driver
Imports proces

''' <summary>
''' Adds SPV requests to the "sp" collection. Each request is stored in state 3 with its web-service
''' query in solicitare, and bgt_spvtransmite sends it to
''' https://webserviced.anaf.ro/SPVWS2/rest/cerere?{solicitare}.
''' </summary>
Public Class Dialog11
    ''' <summary>
    ''' True when opened from the company list: the choice then includes all companies matched by
    ''' Form1.myFiltersCf. False lists every company with SPV.
    ''' </summary>
    Public filters As Boolean = False
    ''' <summary>
    ''' The company to preselect. Nothing opens the dialog with no preselected company, or with
    ''' all filtered companies when filters is set.
    ''' </summary>
    Public myCf As oCf = Nothing

    ''' <summary>
    ''' One SPV request kind: the text shown, the "tip" sent to the web service, and whether it
    ''' needs a year and a month.
    ''' </summary>
    Private Class oTipSol
        Public nume As String = ""
        Public tip As String = ""
        Public an As Boolean = False
        Public luna As Boolean = False
        Public Overrides Function ToString() As String
            Return nume
        End Function
    End Class

    Dim cfs As New List(Of oCf)
    Dim toate As String = ""

    Private Sub Dialog11_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The "tip" values are the ones the answers are recognised by: VECTOR FISCAL (Dialog13
        ' vector), Fisa Rol and Obligatii de plata (datorii, compensări), NeconcordanteD394
        ' (neconcordanțe), Istoric bilant (bilanțuri).
        ftip.Items.Clear()
        ftip.Items.Add(New oTipSol With {.nume = "Vector fiscal", .tip = "VECTOR FISCAL"})
        ftip.Items.Add(New oTipSol With {.nume = "Fișă rol", .tip = "Fisa Rol", .an = True})
        ftip.Items.Add(New oTipSol With {.nume = "Obligații de plată", .tip = "Obligatii de plata"})
        ftip.Items.Add(New oTipSol With {.nume = "Istoric declarații", .tip = "Istoric declaratii", .an = True})
        ftip.Items.Add(New oTipSol With {.nume = "D112 - contribuții angajați", .tip = "D112Contrib", .an = True, .luna = True})
        ftip.Items.Add(New oTipSol With {.nume = "Neconcordanțe D394", .tip = "NeconcordanteD394", .an = True, .luna = True})
        ftip.Items.Add(New oTipSol With {.nume = "Istoric bilanț", .tip = "Istoric bilant", .an = True})

        ' Years run from the current one back to 2015; the month defaults to the previous one.
        fan.Items.Clear()
        For a As Integer = Date.Today.Year To 2015 Step -1
            fan.Items.Add(a.ToString)
        Next
        fluna.Items.Clear()
        For l As Integer = 1 To 12
            fluna.Items.Add(l.ToString("00"))
        Next
        Dim lp As Date = Date.Today.AddMonths(-1)
        fan.SelectedItem = lp.Year.ToString
        If fan.SelectedIndex < 0 Then fan.SelectedIndex = 0
        fluna.SelectedIndex = lp.Month - 1

        ' Only active companies with SPV can send requests, because the job signs in with the
        ' company's certificate. A preselected company is kept even if it lacks the flag.
        Dim cfl As FilterDefinition(Of oCf) = Builders(Of oCf).Filter.Ne(Of Long)("_id", -1)
        If filters Then cfl = Form1.myFiltersCf
        cfs.Clear()
        For Each c In Form1.pr.db.GetCollection(Of oCf)("cf").Find(cfl).Sort(Builders(Of oCf).Sort.Ascending("firma")).ToList
            If (c.activa AndAlso c.spv) Or (Not IsNothing(myCf) AndAlso c._id = myCf._id) Then cfs.Add(c)
        Next
        If Not IsNothing(myCf) AndAlso Not cfs.Exists(Function(x) x._id = myCf._id) Then cfs.Insert(0, myCf)

        ffirma.Items.Clear()
        If filters Then
            toate = "Toate firmele din listă (" & cfs.Count & ")"
            ffirma.Items.Add(toate)
        End If
        ' Item text is "firma · id", as in the other company pickers.
        For Each c In cfs
            ffirma.Items.Add(c.firma & " · " & c._id.ToString)
        Next
        If Not IsNothing(myCf) Then
            ffirma.SelectedItem = myCf.firma & " · " & myCf._id.ToString
        ElseIf filters Then
            ffirma.SelectedIndex = 0
        End If

        ftip.SelectedIndex = 0
        arata()
    End Sub

    Private Sub ftip_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ftip.SelectedIndexChanged, ffirma.SelectedIndexChanged
        arata()
    End Sub

    ''' <summary>
    ''' Enables the period fields the chosen request needs and shows how many requests OK adds.
    ''' </summary>
    Private Sub arata()
        Dim t As oTipSol = TryCast(ftip.SelectedItem, oTipSol)
        If IsNothing(t) Then Exit Sub
        fan.Enabled = t.an
        fluna.Enabled = t.luna
        Dim n As Integer = alese().Count
        If n = 0 Then
            finfo.Text = "Selectați firma."
        Else
            finfo.Text = "Se adaugă " & n & If(n = 1, " solicitare", " solicitări") & " «" & t.nume & "», transmise de IxveBex la ANAF prin serviciul web SPV."
        End If
    End Sub

    ''' <summary>
    ''' The companies the requests are made for: every listed company for the "all" item, otherwise
    ''' the one selected.
    ''' </summary>
    Private Function alese() As List(Of oCf)
        Dim l As New List(Of oCf)
        If ffirma.SelectedIndex < 0 Then Return l
        Dim s As String = ffirma.SelectedItem.ToString
        If filters AndAlso s = toate Then
            l.AddRange(cfs)
        Else
            l.AddRange(cfs.Where(Function(x) s = x.firma & " · " & x._id.ToString))
        End If
        Return l
    End Function

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim t As oTipSol = TryCast(ftip.SelectedItem, oTipSol)
        Dim l = alese()
        If IsNothing(t) Or l.Count = 0 Then
            Form1.pr.probleme("Solicitare / firmă neselectată!")
            Exit Sub
        End If
        Dim spc As IMongoCollection(Of oSp) = Form1.pr.db.GetCollection(Of oSp)("sp")
        Dim n As Integer = 0, dup As Integer = 0
        For Each c In l
            ' The query string is sent as is after "cerere?", e.g.
            ' "tip=Fisa%20Rol&cui=123&an=2024". VECTOR FISCAL gives the same text as Dialog13's
            ' vector requests, so their duplicate check also sees these.
            Dim q As String = "tip=" & Uri.EscapeDataString(t.tip) & "&cui=" & c._id
            If t.an Then q &= "&an=" & fan.SelectedItem.ToString
            If t.luna Then q &= "&luna=" & CInt(fluna.SelectedItem.ToString)
            ' A request still waiting to be sent is not added a second time.
            If spc.CountDocuments(Builders(Of oSp).Filter.And(Builders(Of oSp).Filter.Eq("stare_tip", 3), Builders(Of oSp).Filter.Eq("solicitare", q))) > 0 Then
                dup += 1
                Continue For
            End If
            Dim sp As New oSp
            sp._id = ObjectId.GenerateNewId
            sp.tip = "Solicitare " & t.tip
            sp.firma = c.firma
            sp.cui = c._id
            sp.solicitare = q
            ' State 3 with time_start unset is due at once for bgt_spvtransmite.
            sp.stare_tip = 3
            sp.stare_text = "Așteaptă transmiterea solicitării"
            sp.time_stop = Date.Now.AddDays(1)
            sp.solicitat = Date.Now
            sp.usn = Form1.pr.myUsername
            spc.InsertOne(sp)
            n += 1
        Next
        Dim m As String = "Au fost adăugate " & n & " solicitări SPV."
        If dup > 0 Then m &= Environment.NewLine & dup & " solicitări identice așteaptă deja transmiterea."
        MessageBox.Show(m, "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
