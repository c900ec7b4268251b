' Imports companies and their related records from an Excel workbook, read with EPPlus
' (OfficeOpenXml), into the MongoDB collection "cf", replacing what is stored there. The user
' picks an .xlsx file. The sheet "Firme" is read first into a dictionary of oCf objects keyed by
' the numeric CUI. The optional sheets "Vector", "Variabile", "Contracte", "Fisiere", "Abonamente"
' and "Activitati" are then read in that order, and each of their rows attaches to a company
' already built from "Firme". Every sheet finds its columns by the header text in row 1, not by
' position, and the database is only touched after the whole workbook has been read.
Imports System.IO
Imports MongoDB.Driver
Imports proces

Partial Public Class Dialog7
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends without changing the database when the dialog is cancelled, when a required sheet or
    ''' column is missing, or when any step of reading the workbook throws. The outer Try passes
    ''' every exception's message to Form1.pr.probleme.
    ''' </summary>
    Sub import()
        Dim fd As FileDialog = New OpenFileDialog
        Dim rasp As DialogResult
        fd.CheckFileExists = True
        fd.CheckPathExists = True
        ' Only .xlsx files are offered, because OfficeOpenXml.ExcelPackage reads only the Open XML
        ' format.
        fd.Filter = "Fișier Excel|*.xlsx"
        fd.Title = "Importă firme"
        ' Only an OK result goes on to the import; cancelling the dialog ends the method with no
        ' message.
        rasp = fd.ShowDialog()
        If rasp = Windows.Forms.DialogResult.OK Then
            Dim fisier As String = fd.FileName
            Try
                Dim ex As OfficeOpenXml.ExcelWorksheet

                Dim ixc, i, j, k, jr, ic, nr, x, y, z As Integer
                Dim s, sj, cui, caz As String
                Dim ld As Long

                'Determinarea caracteristicilor deja existente
                Dim fdb As Dictionary(Of Long, oCf) = New Dictionary(Of Long, oCf)
                ' lcf collects the imported companies keyed by CUI. Every later sheet adds only to
                ' companies present here, so rows for a CUI that is absent from "Firme" are
                ' dropped.
                Dim lcf As Dictionary(Of Long, oCf) = New Dictionary(Of Long, oCf)
                ' The current contents of the collection are loaded before the file is read. fdb
                ' supplies fields that the sheet does not carry, and ff is the snapshot written
                ' back if the final write fails. Sorting by "nume" matters to neither use.
                Dim minc As MongoDB.Driver.IMongoCollection(Of oCf) = Form1.pr.db.GetCollection(Of oCf)("cf")
                Dim ff As List(Of oCf) = minc.Find(Builders(Of oCf).Filter.Empty).Sort(Builders(Of oCf).Sort.Ascending("nume")).ToList
                Dim f As oCf
                For Each f In ff
                    ' _id is unique within a MongoDB collection, so Add cannot meet a duplicate
                    ' key here.
                    fdb.Add(f._id, f)
                Next

                ' adic maps each expected header name to its 1-based column number, with -1
                ' meaning the header was not found. The same dictionary is cleared and refilled
                ' for each sheet, so column numbers never carry over from one sheet to the next.
                Dim adic As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)

                adic.Add("Nume", -1)
                adic.Add("Alias", -1)
                adic.Add("CUI", -1)
                adic.Add("TipTVA", -1)
                adic.Add("Reg.Comert", -1)
                adic.Add("Adresa", -1)
                adic.Add("CodPostal", -1)
                adic.Add("Observatii", -1)
                adic.Add("Reprezentant", -1)
                adic.Add("Functie", -1)
                adic.Add("Grupa", -1)
                adic.Add("Responsabil", -1)
                adic.Add("OPFV_Nr", -1)
                adic.Add("OPFV_Insumare", -1)
                adic.Add("OPFV_Estimat", -1)
                adic.Add("OPFV_SingurPDF", -1)
                adic.Add("OPFV_Tip", -1)
                adic.Add("Trez_Cod", -1)
                adic.Add("IBAN", -1)
                adic.Add("Email", -1)
                adic.Add("Email_Declaratii", -1)
                adic.Add("Tel", -1)
                adic.Add("Certificat", -1)
                adic.Add("Tipareste", -1)
                adic.Add("Trimite", -1)
                adic.Add("Activa", -1)
                adic.Add("SPV", -1)
                adic.Add("e-Factura", -1)
                adic.Add("e-Transport", -1)
                adic.Add("EPL", -1)
                adic.Add("STP", -1)
                adic.Add("CAEN", -1)


                Dim xeinfo As FileInfo = New FileInfo(fd.FileName)
                ' The Using block disposes the package even when one of the Exit Sub statements
                ' below leaves early. Those early exits come before any database write.
                Using xepk As OfficeOpenXml.ExcelPackage = New OfficeOpenXml.ExcelPackage(xeinfo)
                    With xepk


                        ' EPPlus returns Nothing for a sheet name that is not in the workbook,
                        ' which the next check turns into a reported problem.
                        ex = .Workbook.Worksheets("Firme")
                        If IsNothing(ex) Then
                            Form1.pr.probleme("Registrul trebuie să conțină foaia ""Firme""")
                            Exit Sub
                        End If

                        ' Header matching is exact and case-sensitive, because the dictionary uses
                        ' the default string comparer. Unknown headers are ignored, and a repeated
                        ' header ends up with its rightmost column. Example: headers "CUI",
                        ' "Nume", "cui" give CUI=1 and Nume=2, and "cui" is ignored.
                        For k = 1 To ex.Dimension.End.Column
                            caz = ex.Cells(1, k).Value
                            If caz <> "" Then
                                If adic.ContainsKey(caz) Then adic(caz) = k
                            End If
                        Next

                        ' Only Nume and CUI are mandatory on this sheet. Every other field keeps
                        ' its default when its column is missing, which is why each read below is
                        ' guarded by a test for > -1.
                        If adic("Nume") = -1 Or adic("CUI") = -1 Then
                            Form1.pr.probleme("Foaia ""Firme"" trebuie să conțină cel puțin coloanele Nume și CUI")
                            Exit Sub
                        End If

                        ' Row 1 holds the headers, so data starts at row 2. A row is taken only
                        ' when its first column is non-empty, whichever header that column
                        ' carries.
                        For ic = 2 To ex.Dimension.End.Row
                            If Not IsNothing(ex.Cells(ic, 1).Value) Then
                                If ex.Cells(ic, 1).Value.ToString <> "" Then
                                    ' Every imported company is stamped with the current user's
                                    ' name in usn.
                                    Dim cf As oCf = New oCf With {.usn = Form1.pr.myUsername}
                                    Dim id As Long = 0
                                    If adic("Nume") > -1 Then cf.firma = ex.Cells(ic, adic("Nume")).Value

                                    ' A CUI that is missing, non-numeric or zero leaves id at 0,
                                    ' and the row is skipped through gf. Negative values pass this
                                    ' check, and -1 has its own meaning at the database write
                                    ' below.
                                    If adic("CUI") > -1 Then Long.TryParse(ex.Cells(ic, adic("CUI")).Value, id)
                                    If id = 0 Then GoTo gf
                                    cf._id = id

                                    If adic("Alias") > -1 Then cf.ali = ex.Cells(ic, adic("Alias")).Value
                                    If adic("TipTVA") > -1 Then
                                        ' A failed parse leaves tiptva at its default. The next
                                        ' line then sets anything outside 0..2 to 0, so both 5 and
                                        ' -1 become 0.
                                        Integer.TryParse(ex.Cells(ic, adic("TipTVA")).Value, cf.tiptva)
                                    End If
                                    If cf.tiptva < 0 Or cf.tiptva > 2 Then cf.tiptva = 0

                                    ' Appending "" turns an empty cell (Nothing) into an empty
                                    ' string, so the field never stays Nothing when its column
                                    ' exists.
                                    If adic("Reg.Comert") > -1 Then cf.regcom = ex.Cells(ic, adic("Reg.Comert")).Value & ""

                                    If adic("Adresa") > -1 Then cf.adresa = ex.Cells(ic, adic("Adresa")).Value & ""
                                    If adic("CodPostal") > -1 Then cf.cp = ex.Cells(ic, adic("CodPostal")).Value & ""

                                    If adic("Observatii") > -1 Then cf.obs = ex.Cells(ic, adic("Observatii")).Value & ""

                                    If adic("Reprezentant") > -1 Then cf.rep = ex.Cells(ic, adic("Reprezentant")).Value & ""
                                    If adic("Functie") > -1 Then cf.repfun = ex.Cells(ic, adic("Functie")).Value & ""

                                    If adic("Grupa") > -1 Then cf.grupa = ex.Cells(ic, adic("Grupa")).Value & ""

                                    If adic("Responsabil") > -1 Then cf.res = ex.Cells(ic, adic("Responsabil")).Value & ""

                                    If adic("OPFV_Nr") > -1 Then cf.nropfv = ex.Cells(ic, adic("OPFV_Nr")).Value

                                    ' These three flags are True only when the cell equals "1".
                                    ' Any other content, such as "yes" or 2, gives False.
                                    If adic("OPFV_Insumare") > -1 Then cf.suopfv = (ex.Cells(ic, adic("OPFV_Insumare")).Value = "1")
                                    If adic("OPFV_Estimat") > -1 Then cf.estopfv = (ex.Cells(ic, adic("OPFV_Estimat")).Value = "1")
                                    If adic("OPFV_SingurPDF") > -1 Then cf.tpdopfv = (ex.Cells(ic, adic("OPFV_SingurPDF")).Value = "1")
                                    If adic("OPFV_Tip") > -1 Then cf.tipopfv = ex.Cells(ic, adic("OPFV_Tip")).Value & ""

                                    If adic("Trez_Cod") > -1 Then
                                        If Not IsNothing(ex.Cells(ic, adic("Trez_Cod")).Value) Then
                                            ' The value is left-padded with zeros to three
                                            ' characters, so 7 becomes "007". Longer values are
                                            ' kept as they are.
                                            cf.trez = ex.Cells(ic, adic("Trez_Cod")).Value.ToString.PadLeft(3, "0"c)
                                        End If
                                    End If
                                    ' After "000" is cleared, any code that is not among the keys
                                    ' of Form1.pr.trez_id is also cleared, so only known codes are
                                    ' stored.
                                    If cf.trez = "000" Then cf.trez = ""
                                    If Not Form1.pr.trez_id.ContainsKey(cf.trez) Then
                                        cf.trez = ""
                                    End If

                                    If adic("IBAN") > -1 Then
                                        cf.iban = New List(Of String)
                                        ' Convert.ToString maps an empty cell to an empty string,
                                        ' and the comma split with RemoveEmptyEntries then gives
                                        ' an empty list. "A,,B" yields two entries, "A" and "B".
                                        ' Entries are not trimmed, so "A, B" keeps the leading
                                        ' space in " B".
                                        cf.iban.AddRange(Convert.ToString(ex.Cells(ic, adic("IBAN")).Value).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries))
                                    End If

                                    If adic("Email") > -1 Then cf.email = ex.Cells(ic, adic("Email")).Value & ""

                                    If adic("Email_Declaratii") > -1 Then cf.emaildecl = ex.Cells(ic, adic("Email_Declaratii")).Value & ""

                                    If adic("Tel") > -1 Then cf.tel = ex.Cells(ic, adic("Tel")).Value & ""

                                    If adic("Certificat") > -1 Then cf.cert = ex.Cells(ic, adic("Certificat")).Value & ""

                                    ' prts and emls are created only when their column exists. The
                                    ' "Fisiere" sheet later adds to these same lists.
                                    If adic("Tipareste") > -1 Then
                                        cf.prts = New List(Of String)
                                        cf.prts.AddRange(Convert.ToString(ex.Cells(ic, adic("Tipareste")).Value).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries))
                                    End If

                                    If adic("Trimite") > -1 Then
                                        cf.emls = New List(Of String)
                                        cf.emls.AddRange(Convert.ToString(ex.Cells(ic, adic("Trimite")).Value).Split(New String() {","}, StringSplitOptions.RemoveEmptyEntries))
                                    End If

                                    ' Convert.ToString formats a numeric cell holding 1 as "1", so
                                    ' a numeric 1 and the text "1" both count as True for these
                                    ' flags.
                                    If adic("Activa") > -1 Then cf.activa = (Convert.ToString(ex.Cells(ic, adic("Activa")).Value) = "1")

                                    If adic("SPV") > -1 Then cf.spv = (Convert.ToString(ex.Cells(ic, adic("SPV")).Value) = "1")

                                    If adic("e-Factura") > -1 Then cf.efa = (Convert.ToString(ex.Cells(ic, adic("e-Factura")).Value) = "1")

                                    If adic("e-Transport") > -1 Then cf.etr = (Convert.ToString(ex.Cells(ic, adic("e-Transport")).Value) = "1")

                                    If adic("EPL") > -1 Then cf.epl = (Convert.ToString(ex.Cells(ic, adic("EPL")).Value) = "1")

                                    If adic("STP") > -1 Then cf.stp = (Convert.ToString(ex.Cells(ic, adic("STP")).Value) = "1")

                                    ' CAEN is assigned as the raw cell value, without the & ""
                                    ' conversion used for the text fields.
                                    If adic("CAEN") > -1 Then cf.caen = ex.Cells(ic, adic("CAEN")).Value

                                    ' The sheet does not carry these fields, and the collection is
                                    ' later replaced as a whole. They are therefore copied from
                                    ' the stored company with the same CUI; without this copy
                                    ' every import would reset them. A CUI that is new to the
                                    ' database keeps the defaults.
                                    If fdb.ContainsKey(cf._id) Then
                                        cf.epl_luna = fdb(cf._id).epl_luna
                                        cf.stp_luna = fdb(cf._id).stp_luna
                                        cf.spv_try = fdb(cf._id).spv_try
                                        cf.spv_ult = fdb(cf._id).spv_ult
                                        cf.sfa_ult = fdb(cf._id).sfa_ult
                                        cf.efa_try = fdb(cf._id).efa_try
                                        cf.efa_ult = fdb(cf._id).efa_ult
                                        cf.etr_try = fdb(cf._id).etr_try
                                        cf.etr_ult = fdb(cf._id).etr_ult
                                        cf.semnal = fdb(cf._id).semnal
                                        cf.onrcse = fdb(cf._id).onrcse
                                    End If

                                    ' The first row for a given CUI wins. Later rows with the same
                                    ' CUI are built but thrown away.
                                    If Not lcf.ContainsKey(id) Then lcf.Add(cf._id, cf)

                                End If 'If ex.Cells(ic, 1).Value.ToString <> "" Then
                            End If

' gf is the jump target for a rejected row, and Next carries on with the following row.
gf:                     Next 'ic

                        ' The header dictionary is rebuilt for "Vector", because its columns
                        ' differ from those of "Firme".
                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("Categorie", -1)
                        adic.Add("Obiect", -1)
                        adic.Add("Nume", -1)
                        adic.Add("Perioada", -1)
                        adic.Add("Termen", -1)
                        adic.Add("Termen_Sem", -1)
                        adic.Add("Luna_start", -1)
                        adic.Add("Luna_stop", -1)

                        ' This sheet is optional and is skipped when absent. If it is present but
                        ' lacks a required column, the whole import stops before anything is
                        ' written.
                        ex = .Workbook.Worksheets("Vector")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            If adic("CUI") = -1 Or adic("Categorie") = -1 Or adic("Obiect") = -1 Then
                                Form1.pr.probleme("Foaia ""Vector"" trebuie să conțină cel puțin coloanele CUI, Categorie și Obiect")
                                Exit Sub
                            End If

                            For ic = 2 To ex.Dimension.End.Row
                                If Not IsNothing(ex.Cells(ic, 1).Value) Then
                                    If ex.Cells(ic, 1).Value.ToString <> "" Then
                                        Dim cf As oVect = New oVect
                                        Dim id As Long = 0

                                        ' Rows whose CUI is not positive, or is not among the
                                        ' companies read from "Firme", are skipped through gv.
                                        Long.TryParse(ex.Cells(ic, adic("CUI")).Value, id)
                                        If id <= 0 OrElse Not lcf.ContainsKey(id) Then GoTo gv

                                        ' Categorie codes map A to 0, D to 1 and O to 2. Any other
                                        ' value leaves cat at its default.
                                        Select Case ex.Cells(ic, adic("Categorie")).Value
                                            Case "A" : cf.cat = 0
                                            Case "D" : cf.cat = 1
                                            Case "O" : cf.cat = 2
                                        End Select

                                        If adic("Obiect") > -1 Then cf.obe = ex.Cells(ic, adic("Obiect")).Value & ""
                                        If adic("Nume") > -1 Then cf.nue = ex.Cells(ic, adic("Nume")).Value & ""

                                        ' Perioada letters map L to 1, T to 3, S to 6 and A to 12.
                                        ' Only T, S and A read Termen, and only S and A read
                                        ' Termen_Sem. Integer.Parse throws on non-numeric text,
                                        ' which stops the whole import through the outer Catch.
                                        ' Negative numbers are raised to 0, so -3 becomes 0.
                                        If adic("Perioada") > -1 Then
                                            Select Case ex.Cells(ic, adic("Perioada")).Value
                                                Case "L" : cf.per = 1
                                                Case "T"
                                                    cf.per = 3
                                                    If adic("Termen") > -1 Then cf.ter = Math.Max(0, Integer.Parse(ex.Cells(ic, adic("Termen")).Value))
                                                Case "S"
                                                    cf.per = 6
                                                    If adic("Termen") > -1 Then cf.ter = Math.Max(0, Integer.Parse(ex.Cells(ic, adic("Termen")).Value))
                                                    If adic("Termen_Sem") > -1 Then cf.tes = Math.Max(0, Integer.Parse(ex.Cells(ic, adic("Termen_Sem")).Value))
                                                Case "A"
                                                    cf.per = 12
                                                    If adic("Termen") > -1 Then cf.ter = Math.Max(0, Integer.Parse(ex.Cells(ic, adic("Termen")).Value))
                                                    If adic("Termen_Sem") > -1 Then cf.tes = Math.Max(0, Integer.Parse(ex.Cells(ic, adic("Termen_Sem")).Value))
                                            End Select
                                        End If

                                        If adic("Luna_start") > -1 Then cf.luna_start = ex.Cells(ic, adic("Luna_start")).Value & ""
                                        If adic("Luna_stop") > -1 Then cf.luna_stop = ex.Cells(ic, adic("Luna_stop")).Value & ""

                                        ' Each valid row appends one entry to the company's vector
                                        ' list. Identical rows are not merged.
                                        lcf(id).vector.Add(cf)
                                    End If
                                End If
gv:                         Next
                        End If

                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("Denumire", -1)
                        adic.Add("Valoare", -1)

                        ' On "Variabile", rows are not filtered by their first column. A later row
                        ' with the same Denumire for the same company overwrites the earlier
                        ' value, so the last row wins.
                        ex = .Workbook.Worksheets("Variabile")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            If adic("CUI") = -1 Or adic("Denumire") = -1 Or adic("Valoare") = -1 Then
                                Form1.pr.probleme("Foaia ""Variabile"" trebuie să conțină cel puțin coloanele CUI, Denumire, Valoare")
                                Exit Sub
                            End If

                            Dim dn, dv As String
                            For ic = 2 To ex.Dimension.End.Row
                                dn = "" : dv = ""
                                Dim idv As Long = 0
                                Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                                If idv > 0 AndAlso lcf.ContainsKey(idv) Then
                                    dn = ex.Cells(ic, adic("Denumire")).Value & ""
                                    dv = ex.Cells(ic, adic("Valoare")).Value & ""
                                    If lcf(idv).vars.ContainsKey(dn) Then
                                        lcf(idv).vars(dn) = dv
                                    Else
                                        lcf(idv).vars.Add(dn, dv)
                                    End If
                                End If
                            Next
                        End If

                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("Tip", -1)
                        adic.Add("CUI_Partener", -1)
                        adic.Add("Contract", -1)
                        adic.Add("Comandă", -1)
                        adic.Add("Descriere", -1)
                        adic.Add("Email", -1)

                        ' All four required columns must be present, or the whole import stops.
                        ' Tip, Comandă and Descriere are optional.
                        ex = .Workbook.Worksheets("Contracte")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            If adic("CUI") = -1 Or adic("CUI_Partener") = -1 Or adic("Contract") = -1 Or adic("Email") = -1 Then
                                Form1.pr.probleme("Foaia ""Contracte"" trebuie să conțină cel puțin coloanele CUI, CUI_Partener, Contract și Email")
                                Exit Sub
                            End If

                            ' Rows are not filtered by their first column here. Each valid row
                            ' appends a new oCtr, so duplicate rows are kept.
                            For ic = 2 To ex.Dimension.End.Row
                                Dim ctr As oCtr = New oCtr
                                Dim idv As Long = 0

                                Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                                If idv <= 0 OrElse Not lcf.ContainsKey(idv) Then GoTo gk

                                If adic("Tip") > -1 Then
                                    ' The text "Primit" becomes "P" and "Trimis" becomes "T". Any
                                    ' other text leaves tip at its default.
                                    Select Case ex.Cells(ic, adic("Tip")).Value
                                        Case "Primit" : ctr.tip = "P"
                                        Case "Trimis" : ctr.tip = "T"
                                    End Select
                                End If

                                ' A missing or non-numeric partner CUI leaves cui_p at 0 but does
                                ' not skip the row.
                                Long.TryParse(ex.Cells(ic, adic("CUI_Partener")).Value, ctr.cui_p)
                                ctr.ctr = ex.Cells(ic, adic("Contract")).Value & ""
                                If adic("Comandă") > -1 Then ctr.ord = ex.Cells(ic, adic("Comandă")).Value & ""
                                If adic("Descriere") > -1 Then ctr.des = ex.Cells(ic, adic("Descriere")).Value & ""

                                ctr.email = ex.Cells(ic, adic("Email")).Value & ""

                                lcf(idv).ctrs.Add(ctr)
gk:                         Next
                        End If


                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("Tip", -1)
                        adic.Add("Tipareste", -1)
                        adic.Add("Tr.Email", -1)
                        adic.Add("Email", -1)

                        ' Unlike the earlier sheets, every listed column is required here, so the
                        ' > -1 checks below always hold.
                        ex = .Workbook.Worksheets("Fisiere")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            For Each cla As KeyValuePair(Of String, Integer) In adic
                                If cla.Value = -1 Then
                                    Form1.pr.probleme("Foaia ""Fisiere"" trebuie să conțină toate coloanele")
                                    Exit Sub
                                End If
                            Next

                            Dim idv As Long
                            Dim fi As Object
                            Dim fil_e As Dictionary(Of String, String)

                            For ic = 2 To ex.Dimension.End.Row
                                fil_e = New Dictionary(Of String, String)

                                idv = 0
                                Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                                If idv <= 0 OrElse Not lcf.ContainsKey(idv) Then GoTo fvit

                                ' The raw value of Tip, not converted to text, is used as the key
                                ' in prts, emls and emailfi.
                                fi = ex.Cells(ic, adic("Tip")).Value
                                If adic("Tipareste") > -1 Then
                                    ' The type is added only when the flag cell is "1" and the
                                    ' type is not already in the list. This merges it with the
                                    ' list built from the company's Tipareste column without
                                    ' adding duplicates.
                                    If Not lcf(idv).prts.Contains(fi) AndAlso (ex.Cells(ic, adic("Tipareste")).Value & "" = "1") Then lcf(idv).prts.Add(fi)
                                End If

                                If adic("Tr.Email") > -1 Then
                                    If Not lcf(idv).emls.Contains(fi) AndAlso (ex.Cells(ic, adic("Tr.Email")).Value & "" = "1") Then lcf(idv).emls.Add(fi)
                                End If

                                ' An empty Email cell leaves any existing entry alone. A non-empty
                                ' one sets or replaces the entry, so for each type the last
                                ' non-empty row wins.
                                Dim se = ex.Cells(ic, adic("Email")).Value & ""
                                If se <> "" Then
                                    If Not lcf(idv).emailfi.ContainsKey(fi) Then lcf(idv).emailfi.Add(fi, "")
                                    lcf(idv).emailfi(fi) = se
                                End If
fvit:                       Next

                        End If

                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("CUI_Furnizor", -1)
                        adic.Add("Contract", -1)
                        adic.Add("Denumire", -1)
                        adic.Add("Valoare", -1)
                        adic.Add("Moneda", -1)
                        adic.Add("Avans", -1)
                        adic.Add("Perioada", -1)
                        adic.Add("Zi", -1)
                        adic.Add("Termen", -1)
                        adic.Add("Luna_start", -1)
                        adic.Add("Luna_stop", -1)
                        adic.Add("Ultima_luna", -1)

                        ' Every listed column is required on "Abonamente". A missing header stops
                        ' the whole import before any write.
                        ex = .Workbook.Worksheets("Abonamente")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            For Each cla As KeyValuePair(Of String, Integer) In adic
                                If cla.Value = -1 Then
                                    Form1.pr.probleme("Foaia ""Abonamente"" trebuie să conțină toate coloanele")
                                    Exit Sub
                                End If
                            Next

                            Dim idv As Long
                            For ic = 2 To ex.Dimension.End.Row
                                idv = 0
                                Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                                If idv <= 0 OrElse Not lcf.ContainsKey(idv) Then GoTo kabo

                                Dim abo As oAbo = New oAbo
                                ' Numeric fields use TryParse, so a bad cell leaves 0 instead of
                                ' stopping the import. Avans is True only for "1".
                                Long.TryParse(ex.Cells(ic, adic("CUI_Furnizor")).Value, abo.furnizor)
                                ' The Contract text becomes the key under which the subscription
                                ' is stored in abos. "Activitati" rows find their subscription
                                ' through this key.
                                Dim ctr = ex.Cells(ic, adic("Contract")).Value & ""
                                abo.nume = ex.Cells(ic, adic("Denumire")).Value & ""
                                Decimal.TryParse(ex.Cells(ic, adic("Valoare")).Value, abo.val)
                                abo.mon = ex.Cells(ic, adic("Moneda")).Value & ""
                                abo.avans = (ex.Cells(ic, adic("Avans")).Value & "" = "1")
                                Integer.TryParse(ex.Cells(ic, adic("Perioada")).Value, abo.per)
                                Integer.TryParse(ex.Cells(ic, adic("Zi")).Value, abo.zi)
                                Integer.TryParse(ex.Cells(ic, adic("Termen")).Value, abo.ter)
                                abo.luna_start = ex.Cells(ic, adic("Luna_start")).Value & ""
                                abo.luna_stop = ex.Cells(ic, adic("Luna_stop")).Value & ""
                                abo.ult_luna = ex.Cells(ic, adic("Ultima_luna")).Value & ""

                                lcf(idv).abos.Add(ctr, abo)
kabo:                       Next

                        End If

                        adic.Clear()
                        adic.Add("CUI", -1)
                        adic.Add("Contract", -1)
                        adic.Add("Denumire", -1)
                        adic.Add("Valoare", -1)
                        adic.Add("Moneda", -1)
                        adic.Add("Um", -1)
                        adic.Add("Perioada", -1)
                        adic.Add("Zi", -1)
                        adic.Add("Data", -1)
                        adic.Add("Sarcina_client", -1)
                        adic.Add("Notificare", -1)
                        adic.Add("Ultima_luna", -1)

                        ' This sheet has to be read after "Abonamente", because each of its rows
                        ' attaches to a subscription already stored under the contract text.
                        ex = .Workbook.Worksheets("Activitati")
                        If Not IsNothing(ex) Then
                            For k = 1 To ex.Dimension.End.Column
                                caz = ex.Cells(1, k).Value
                                If caz <> "" Then
                                    If adic.ContainsKey(caz) Then adic(caz) = k
                                End If
                            Next

                            For Each cla As KeyValuePair(Of String, Integer) In adic
                                If cla.Value = -1 Then
                                    Form1.pr.probleme("Foaia ""Activitati"" trebuie să conțină toate coloanele")
                                    Exit Sub
                                End If
                            Next

                            Dim idv As Long
                            For ic = 2 To ex.Dimension.End.Row
                                idv = 0
                                Long.TryParse(ex.Cells(ic, adic("CUI")).Value, idv)
                                If idv <= 0 OrElse Not lcf.ContainsKey(idv) Then GoTo kact

                                Dim abo = ex.Cells(ic, adic("Contract")).Value & ""
                                ' The company's abos are scanned for the row's contract text, and
                                ' Exit For stops at the first match. A row whose contract matches
                                ' no subscription is dropped.
                                For Each cf As KeyValuePair(Of String, oAbo) In lcf(idv).abos
                                    If cf.Key = abo Then
                                        Dim act As oAct = New oAct
                                        act.nume = ex.Cells(ic, adic("Denumire")).Value & ""
                                        Decimal.TryParse(ex.Cells(ic, adic("Valoare")).Value, act.val)
                                        act.mon = ex.Cells(ic, adic("Moneda")).Value & ""
                                        act.um = ex.Cells(ic, adic("Um")).Value & ""
                                        ' D sets per to -1 and reads Data as an OLE Automation
                                        ' date serial, the number Excel stores for a date, through
                                        ' DateTime.FromOADate. The other letters map as on
                                        ' "Vector". Long.Parse throws on a cell that is not an
                                        ' integer, which stops the import.
                                        Select Case ex.Cells(ic, adic("Perioada")).Value
                                            Case "D"
                                                act.per = -1
                                                ' This test compares text, not numbers: "45000" and
                                                ' "5" pass, while "0" and "-5" fail because they do
                                                ' not sort after "0".
                                                If ex.Cells(ic, adic("Data")).Value.ToString > "0" Then act.data = DateTime.FromOADate(Long.Parse(ex.Cells(ic, adic("Data")).Value))
                                            Case "L" : act.per = 1
                                            Case "T" : act.per = 3
                                            Case "S" : act.per = 6
                                            Case "A" : act.per = 12
                                        End Select
                                        ' Zi, Sarcina_client and Notificare follow the same rules
                                        ' as on "Abonamente": TryParse for the day, and "1" for
                                        ' True.
                                        Integer.TryParse(ex.Cells(ic, adic("Zi")).Value, act.zi)
                                        act.sarcl = (ex.Cells(ic, adic("Sarcina_client")).Value & "" = "1")
                                        act.notif = (ex.Cells(ic, adic("Notificare")).Value & "" = "1")
                                        act.ult_luna = ex.Cells(ic, adic("Ultima_luna")).Value & ""
                                        cf.Value.acts.Add(act)
                                        Exit For
                                    End If
                                Next

kact:                       Next

                        End If


                    End With

                End Using

                ' The values of the dictionary are copied into a list so that they can be inserted
                ' in a single InsertMany call.
                Dim cfl As List(Of oCf) = New List(Of oCf)
                For Each cff In lcf
                    cfl.Add(cff.Value)
                Next
                ' When no company was read, the database is left unchanged, but the message below
                ' still reports 0.
                If cfl.Count > 0 Then
                    Try
                        ' When the import holds a company with CUI -1, the entire collection is
                        ' cleared. Otherwise the stored document with _id -1 is kept and all
                        ' others are deleted. Example: stored ids {-1, 10, 20} and imported {10,
                        ' 30} delete 10 and 20, keep -1, then insert 10 and 30.
                        If lcf.ContainsKey(-1) Then   ' se trimite fișierul întreg, cu toate datele
                            minc.DeleteMany(Builders(Of oCf).Filter.Empty)
                        Else
                            minc.DeleteMany(Builders(Of oCf).Filter.Ne("_id", -1L))
                        End If
                        minc.InsertMany(cfl)
                    Catch
                        ' The companies loaded at the start are written back before the error is
                        ' reported.
                        minc.DeleteMany(Builders(Of oCf).Filter.Empty)
                        ' The driver does not accept an empty batch, so the restore insert is
                        ' skipped when the snapshot is empty. Throw then passes the original
                        ' exception to the outer Catch.
                        If ff.Count > 0 Then minc.InsertMany(ff)
                        Throw
                    End Try
                End If

                ' The count covers companies only, not the vector, contract, subscription or
                ' activity rows attached to them.
                MessageBox.Show(cfl.Count & " firme au fost importate.", "IxveBex", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                ' Exceptions raised while reading the workbook arrive before any write, so in that
                ' case the collection is unchanged.
                Form1.pr.probleme(ex.Message)
            End Try
        End If

    End Sub


End Class
