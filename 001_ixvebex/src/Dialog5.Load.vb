' Sets up and tears down a settings dialog whose values live on Form1.pr and in the first document
' of the MongoDB "sy" collection. On load it gates controls on Form1.pr.modpasiv, fills the month
' lists, snapshots the connection string and calls dbconn before starting a polling timer.
' set_loadforms copies each mySy field into its control and then locks the sections that this user
' may not edit. On closing the user chooses to save, discard or stay, and a successful save queues
' one follow-up step on Form1.pr, picked by what changed.
Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports Microsoft
Imports MongoDB
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports MongoDB.Bson.Serialization
Imports MongoDB.Bson.Serialization.Attributes
Imports MongoDB.Driver.GridFS

Partial Public Class Dialog5
    Inherits System.Windows.Forms.Form

    Private Sub Dialog5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim lda As Date
        Dim ldn As Date

        ' The lists run from December of the current year back to January of the lower bound
        ' below, newest first. With the years one apart, each list gets 24 months after the
        ' leading blank.
        lda = New Date(Date.Today.Year, 12, 1)
        ldn = New Date(2011, 1, 1)
        ' Only a user with modpasiv = 0 sees the eye buttons and may use the cleanup button and
        ' the pasvcui setting.
        Me.pweye.Visible = (Form1.pr.modpasiv = 0)
        Me.onrcpweye.Visible = (Form1.pr.modpasiv = 0)
        Me.smspweye.Visible = (Form1.pr.modpasiv = 0)
        Me.pasvcui.Enabled = (Form1.pr.modpasiv = 0)
        Me.btncleanup.Enabled = (Form1.pr.modpasiv = 0)

        Me.folddump.Text = ""
        vstart.Items.Clear()
        vstop.Items.Clear()
        vstart.Items.Add("")
        vstop.Items.Add("")
        While lda >= ldn
            vstart.Items.Add(lda.ToString("yyyy.MM"))
            vstop.Items.Add(lda.ToString("yyyy.MM"))
            lda = lda.AddMonths(-1)
        End While

        Me.mongopath = Form1.pr.getmongopath
        Me.connstring.Text = Form1.pr.myMongo
        ' The snapshot is compared with the edited text on closing to choose between the "reload"
        ' and "start2" steps.
        Me.connstring_old = Me.connstring.Text
        ' Strips every character that is not a word character, hyphen, underscore, backslash or
        ' space, so "a.b@c" becomes "abc".
        Me.tuser.Text = System.Text.RegularExpressions.Regex.Replace(Form1.pr.myUsername, "[^\w\-_\\ ]", "")

        ' The change flags start cleared, so "restart" is queued only after an edit in this
        ' session sets mdb_changed.
        Me.usi_changed = False
        Me.mdb_changed = False

        dbconn()
        ' The handler is attached here rather than in the designer, so the timer ticks only after
        ' dbconn has run.
        AddHandler Me.stim.Tick, AddressOf Me.stick
        stim.Enabled = True
        stim.Interval = 3000  '  3 secunde
    End Sub

    Private Sub Dialog5_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Choosing No skips saving but still closes. Choosing Cancel keeps the dialog open.
        Select Case MessageBox.Show("Salvează modificările?", "IxveBex", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case Windows.Forms.DialogResult.Yes
                ' A failed save cancels the close, so the user keeps the edited values on screen.
                If Not savecf() Then
                    e.Cancel = True
                    Exit Sub
                Else
                    If Not IsNothing(Me.bgw) Then
                        If Me.bgw.IsBusy Then
                            ' The background worker is told to cancel before any follow-up step is
                            ' queued on Form1.pr.
                            Me.bgw.CancelAsync()
                        End If
                    End If
                    If Form1.Visible Then
                        ' efectuez salvarile necesare in restul aplicatiei, incepand cu start2 ( pe start foloseste threaduri si merg pe rand )
                        If Me.mdb_changed Then
                            Form1.pr.nextseq("restart", 1000)
                        Else
                            If Me.connstring_old <> Me.connstring.Text Then
                                Form1.pr.nextseq("reload", 100)
                            Else
                                Form1.pr.nextseq("start2", 100)
                            End If
                        End If
                    End If
                End If
            Case Windows.Forms.DialogResult.Cancel
                e.Cancel = True
                Exit Sub
        End Select
        ' This is reached after a successful save or after No. The dialog result comes from dr,
        ' not from the button pressed.
        Me.DialogResult = CType(Me.dr, DialogResult)
        Me.Dispose()
    End Sub

    Private Sub set_loadforms()
        Dim t As IMongoCollection(Of proces.oSy)
        Dim lo As List(Of String)
        Dim smked As Boolean
        ' Without a database the controls keep their designer values.
        If Not IsNothing(Form1.pr.db) Then
            t = Form1.pr.db.GetCollection(Of proces.oSy)("sy")
            Me.mySy = t.Find(Builders(Of proces.oSy).Filter.Empty).FirstOrDefault
            ' An empty collection yields a fresh oSy, so the fields below read its default values.
            If IsNothing(Me.mySy) Then Me.mySy = New proces.oSy
            Me.retres.Enabled = (Form1.pr.modpasiv = 0 AndAlso Form1.pr.myMongoAut <> "")
            ' Checked when an auth value exists that does not start with "belrilix6u". Only users with
            ' modpasiv = 0 may change it.
            Me.retres.Checked = (Form1.pr.myMongoAut <> "" AndAlso Not Form1.pr.myMongoAut.StartsWith("belrilix6u"))
            ' Keeps the starting state of the checkbox.
            Me.retres_old = Me.retres.Checked
            ' iau liniile din sy'
            Me.pasvcui.Checked = Me.mySy.pasvcui
            Me.folddump.Text = Me.mySy.folddump
            If Me.folddump.Text = "" Then
                Me.perddump.SelectedIndex = 0
            Else
                ' Clamps the stored index to the last item. For example, a stored 7 with 5 items
                ' selects index 4.
                Me.perddump.SelectedIndex = Math.Min(Me.mySy.perddump, Me.perddump.Items.Count - 1)
            End If
            ' Stored day counts map to list positions: 0 and 1 map directly, and 10, 30 and 90 map
            ' to 2, 3 and 4. Any other value leaves the selection unchanged.
            Select Case Me.mySy.daysdump
                Case 0, 1
                    Me.daysdump.SelectedIndex = Me.mySy.daysdump
                Case 10
                    Me.daysdump.SelectedIndex = 2
                Case 30
                    Me.daysdump.SelectedIndex = 3
                Case 90
                    Me.daysdump.SelectedIndex = 4
            End Select
            Me.vtip.SelectedIndex = Me.mySy.ie_tip
            Me.vstart.Text = Me.mySy.ie_luna_start
            Me.vstop.Text = Me.mySy.ie_luna_stop
            ' With no stored date the checkbox is cleared and vdata keeps its current value.
            If (Me.mySy.ie_data = Nothing) Then
                Me.vdtch.Checked = False
            Else
                Me.vdata.Value = Me.mySy.ie_data.toRomanianTime
                Me.vdtch.Checked = True
            End If
            Me.vcifs.Text = String.Join(",", Me.mySy.ie_cifs)
            Me.formdecl.Text = Me.mySy.formdecl
            Me.formrecp.Text = Me.mySy.formrecp
            Me.formspvf.Text = Me.mySy.formspvf
            Me.formfa.Text = Me.mySy.formfa
            Me.formtr.Text = Me.mySy.formtr
            Me.autoexpf.Checked = Me.mySy.autoexpf
            Me.anyeamef.Checked = Me.mySy.anyeamef
            Me.noeaprob.Checked = Me.mySy.noeaprob
            Me.replamef.Checked = Me.mySy.replamef
            Me.trexart.Checked = Me.mySy.trexart
            Me.sfolder.Text = Me.mySy.sfolder
            Me.tfolder.Text = Me.mySy.tfolder
            Me.iofolder.Text = Me.mySy.iofolder
            Me.verifde.Checked = Me.mySy.verifde
            Me.verif394.Checked = Me.mySy.verif394
            Me.savedit.Checked = Me.mySy.savedit
            Me.delayuz.Checked = Me.mySy.delayuz
            Me.theprmm.Value = Me.mySy.theprmm
            Me.thepr.Checked = Me.mySy.thepr
            ' This is called directly because CheckedChanged fires only when the value actually
            ' changes, so the dependent controls could otherwise stay out of step.
            Call Me.thprint_CheckedChanged(Me.thepr, EventArgs.Empty)
            Me.fsrvprint.Checked = Form1.pr.myPrintOnSrv
            Me.fprinter.Items.Clear()
            Me.fprinter.Items.Add("")
            Me.fprinter.Enabled = True
            ' Printer names are collected and sorted so the combo lists them alphabetically after
            ' the blank entry.
            lo = New List(Of String)
            For Each FPrinters In Drawing.Printing.PrinterSettings.InstalledPrinters
                lo.Add(CStr(FPrinters))
            Next
            lo.Sort()
            For Each o In lo
                Me.fprinter.Items.Add(o)
            Next
            Me.fprinter.Text = Form1.pr.myPrint
            Me.elimit.Value = Form1.pr.myLimit
            Me.firecip.Checked = Me.mySy.firecip
            Me.etcumul.SelectedIndex = Me.mySy.etcumul
            Me.delderr.Checked = Me.mySy.delderr
            Me.lsngtva.Checked = Me.mySy.lsngtva
            Me.vtvaeml.Checked = Me.mySy.vtvaeml
            Me.extpdfs.Checked = Me.mySy.extpdfs
            Me.extxmls.Checked = Me.mySy.extxmls
            Me.extzips.Checked = Me.mySy.extzips
            Me.plluna.Checked = Me.mySy.plluna
            Me.plnozero.Checked = Me.mySy.plnozero
            Me.fistrict.Checked = Me.mySy.fistrict
            Me.efatest.Checked = Me.mySy.efatest
            Me.fonrcuser.Text = Me.mySy.onrcuser
            Me.fonrcpass.Text = Me.mySy.onrcpass
            ' Each table is cleared before its show routine refills it, so reloading never
            ' duplicates rows.
            Me.usi.Clear()
            showtabeluseri()
            Me.htm.Clear()
            showtabelhtm()
            Me.acs.Clear()
            showtabelacs()
            Me.dels.Clear()
            Me.DataGridView2.Sort(Me.DataGridView2.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
            ' Editing is allowed when the stored record does not set pasvcui, or when the user has
            ' modpasiv = 0. For example, pasvcui True with modpasiv 1 locks every group and tab
            ' below.
            smked = (Not Me.mySy.pasvcui) Or (Form1.pr.modpasiv = 0)
            Me.GroupSec.Enabled = smked
            Me.GroupDB.Enabled = smked
            Me.btnimportPDF.Enabled = smked
            Me.TabPage1.Enabled = smked
            Me.TabPage2.Enabled = smked
            Me.TabPage3.Enabled = smked
            Me.TabPage4.Enabled = smked
            Me.TabPage5.Enabled = smked
        End If
    End Sub

End Class
