' Exports a month's fiscal Z reports from the MongoDB collection "rz" into the Ciel SQL database
' as accounting notes, or deletes the notes a previous export created, running as BackgroundWorker
' work. It first opens Ciel and rewrites each selected AMEF's worksite, client, sales and payment
' account symbols in place into Ciel row Ids. It then loads the VAT quota Ids and the 4427 account
' Id. Next it groups the month's receipts by device (Nui) and Z number, summing payment and VAT
' totals. e.Argument "DEL" deletes matching note parents; any other value inserts a parent with
' its lines for each Z not yet in Ciel.
Imports System.ComponentModel
Imports MongoDB.Driver

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Progress is reported as (percent, {style, text}). Error exits that happen after the
    ''' connection opens close the reader and connection before returning.
    ''' </summary>
    Private Sub export_ciel_bw(sender As Object, e As DoWorkEventArgs)
        ' Two empty strings mean success with no message. Later branches replace this with "E"
        ' plus an error, or "I" plus a notice.
        e.Result = {"", ""}
        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Conectare la Ciel"})

        ' These are untyped because cielconn can return either a connection or an error string,
        ' which is tested just below.
        Dim cnSql = Nothing, myCmd = Nothing
        Dim cont_4427 As String = ""
        Dim gestiuniIncomplete = ""
        cnSql = cielconn("")
        ' A String result is taken as the connection error text and handed to the caller
        ' unchanged.
        If TypeOf (cnSql) Is String Then
            e.Result = {"E", cnSql.ToString}
            Exit Sub
        ElseIf IsNothing(cnSql) Then
            e.Result = {"E", "Conexiune eșuată la baza de date Ciel"}
            Exit Sub
        End If

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Conturi"})

        Dim nzets As Integer = 0
        Dim conturiInc As String = ""
        Dim vatquotas As New Dictionary(Of Integer, Integer) 'id-urile cotelor TVA in Ciel
        ' This overwrites WarehouseCode in place with the Ciel Worksite Id, which is later inserted
        ' unquoted as WorksiteId. AMEFs that are not selected, or have no code, get "1".
        For Each ame In _currentFirm.amefs
            If ame.Value.IsSelected AndAlso ame.Value.WarehouseCode <> "" Then
                ' The worksite is matched by name, with single quotes doubled so the code fits
                ' inside the SQL literal.
                myCmd = DbQuery("SELECT Id FROM Worksites WHERE Name='" & Replace(ame.Value.WarehouseCode, "'", "''") & "'", cnSql)
                If myCmd.Read Then
                    ame.Value.WarehouseCode = myCmd("Id")
                Else 'punct de lucru nedefinit in Ciel
                    ' Missing names are collected so one error lists them all; for example, codes
                    ' A and B give "Punctele de lucru A, B, nu sunt definite în Ciel".
                    conturiInc &= ame.Value.WarehouseCode & ", "
                End If
            Else
                ame.Value.WarehouseCode = "1"
            End If
        Next
        If conturiInc <> "" Then
            e.Result = {"E", "Punctele de lucru " & conturiInc & "nu sunt definite în Ciel"}
            myCmd.Close() : cnSql.Close()
            Exit Sub
        End If
        For Each ame In _currentFirm.amefs
            If ame.Value.IsSelected Then
                ' An empty client account falls back to symbol 5311. The lookup accepts a symbol
                ' or a name, and the resolved Id replaces client so the inserts can use it
                ' directly.
                Dim contv As String = ame.Value.client
                If contv = "" Then contv = "5311"
                myCmd = DbQuery("SELECT Id FROM AccountingPlans WHERE Symbol='" & Replace(contv, "'", "''") & "' OR Name='" & Replace(contv, "'", "''") & "'", cnSql)
                If myCmd.Read Then
                    ame.Value.client = myCmd("Id").ToString
                Else 'cont client nedefinit in Ciel
                    conturiInc &= contv & ", "
                End If
                ' Only the VAT rates listed in afis_cotas have their sales account translated to
                ' an Id here.
                For Each tva In afis_cotas
                    If ame.Value.Quotas.ContainsKey(tva) Then
                        contv = ame.Value.Quotas(tva)
                        myCmd = DbQuery("SELECT Id FROM AccountingPlans WHERE Symbol='" & Replace(contv, "'", "''") & "'", cnSql)
                        If myCmd.Read Then
                            ame.Value.Quotas(tva) = myCmd("Id").ToString
                        Else 'cont vanzari nedefinit in Ciel
                            conturiInc &= contv & ", "
                        End If
                    End If
                Next

                ame.Value.casalei = "" 'determin contul de casa la data exportului
                ' Payment types 1 to 9 are resolved to Ids. The type 3 account becomes casalei, so
                ' an AMEF with no resolvable type 3 account stops the export below.
                For z = 1 To 9
                    If ame.Value.PaymentAccounts.ContainsKey(z) Then
                        contv = ame.Value.PaymentAccounts(z)
                        myCmd = DbQuery("SELECT Id FROM AccountingPlans WHERE Symbol='" & Replace(contv, "'", "''") & "'", cnSql)
                        If myCmd.Read Then
                            ame.Value.PaymentAccounts(z) = myCmd("Id").ToString
                            If z = 3 Then ame.Value.casalei = myCmd("Id").ToString
                        Else 'cont de plata nedefinit in Ciel
                            conturiInc &= contv & ", "
                        End If
                    End If
                Next
                ' This check runs per AMEF inside the loop, so it fires before the collected
                ' unknown accounts are reported.
                If ame.Value.casalei = "" Then
                    e.Result = {"E", "Contul Numerar nedefinit în BelriLix pentru AMEF " & ame.Key}
                    myCmd.Close() : cnSql.Close()
                    Exit Sub
                End If
            End If
        Next
        ' Unknown client, sales and payment accounts from every selected AMEF are reported
        ' together here.
        If conturiInc <> "" Then
            e.Result = {"E", "Conturile " & conturiInc & "nu sunt definite în Ciel"}
            myCmd.Close() : cnSql.Close()
            Exit Sub
        End If


        'identific id-urile cotelor TVA in Ciel
        myCmd = DbQuery("SELECT Id,QuotaValue FROM VATQuotas", cnSql)
        ' This maps each VAT percentage to its Ciel quota Id. If a rate appears twice, the last Id
        ' read wins. Rates from coteZ must match these integer keys.
        Do While myCmd.Read
            Dim id = myCmd("Id")
            vatquotas(myCmd("QuotaValue")) = id
        Loop

        'contul 4427 - bon fiscal (client amef)
        myCmd = DbQuery("SELECT Id FROM AccountingPlans WHERE Symbol='4427'", cnSql)
        ' This Id is the credit account of every VAT line written in the add branch.
        If myCmd.Read Then
            cont_4427 = myCmd("Id").ToString
        Else 'contul 4427 nu exista
            e.Result = {"E", "Contul 4427 nu există în Ciel"}
            myCmd.Close() : cnSql.Close()
            Exit Sub
        End If

        _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Calcul"})
        ' SortedDictionary makes the export and delete order follow Nui.
        Dim zets As New SortedDictionary(Of String, oAmef_ciel)
        ' Receipts are selected for the current firm with nrB above myZzero, over the half-open
        ' range [selLuna, selendLuna), so a receipt on the boundary is counted in one month only.
        Dim amii = Database.GetCollection(Of Receipt)("rz").Find(
                Builders(Of Receipt).Filter.And(
                    Builders(Of Receipt).Filter.Eq("cui", _currentFirm.Id),
                    Builders(Of Receipt).Filter.Gt("nrB", myZzero),
                    Builders(Of Receipt).Filter.Gte("data", selLuna),
                    Builders(Of Receipt).Filter.Lt("data", selendLuna)
                )
            ).ToList
        gestiuniIncomplete = ""
        ' A receipt from a device that is not defined aborts the whole export. Receipts from
        ' unselected devices are ignored.
        For Each z In amii
            If Not _currentFirm.amefs.ContainsKey(z.Nui) Then
                e.Result = {"E", "AMEF " & z.Nui & " nedefinit în BelriLix"}
                myCmd.Close() : cnSql.Close()
                Exit Sub
            ElseIf _currentFirm.amefs(z.Nui).IsSelected Then
                If Not zets.ContainsKey(z.Nui) Then zets.Add(z.Nui, New oAmef_ciel)
                ' Each new (Nui, ZNumber) pair creates an entry dated from data_RO and adds one to
                ' nzets, which is the denominator of the export progress.
                If Not zets(z.Nui).zets.ContainsKey(z.ZNumber) Then
                    zets(z.Nui).zets.Add(z.ZNumber, New oZet_saga() With {.data = z.data_RO.ToString("yyyy-MM-dd")})
                    nzets += 1
                End If
                ' gest and client are copied from the AMEF after its symbols were replaced with
                ' Ciel Ids.
                zets(z.Nui).gest = _currentFirm.amefs(z.Nui).WarehouseCode
                zets(z.Nui).client = _currentFirm.amefs(z.Nui).client
                zets(z.Nui).zets(z.ZNumber).ReceiptCount += z.ReceiptCount
                For Each item In z.PaymentLines
                    Dim taga = ""
                    ' A payment type with no account is noted once per "type-Nui" pair and its
                    ' amount is not exported. afis_incas is indexed from 0, so type 3 reads
                    ' element 2.
                    If _currentFirm.amefs(z.Nui).PaymentAccounts.ContainsKey(item.Key) Then
                        taga = _currentFirm.amefs(z.Nui).PaymentAccounts(item.Key)
                    ElseIf Not gestiuniIncomplete.Contains(afis_incas(item.Key - 1) & "-" & z.Nui) Then
                        gestiuniIncomplete &= afis_incas(item.Key - 1) & "-" & z.Nui & ", "
                    End If
                    If taga = "" Then
                        'nu exista contul de plata corespunzator tipului de incasare - incasarea nu se exporta
                    Else
                        ' Amounts of the same payment type add up across all receipts of one Z.
                        If Not zets(z.Nui).zets(z.ZNumber).incasari.ContainsKey(item.Key) Then
                            zets(z.Nui).zets(z.ZNumber).incasari.Add(item.Key, New oInc_saga() With {.cont = taga})
                        End If
                        zets(z.Nui).zets(z.ZNumber).incasari(item.Key).total += item.Value
                    End If
                Next
                For Each tva In z.coteZ
                    Dim cont = ""
                    ' A rate missing from Quotas aborts the export. A rate present with an empty
                    ' account is skipped further down.
                    If _currentFirm.amefs(z.Nui).Quotas.ContainsKey(tva.Key) Then
                        cont = _currentFirm.amefs(z.Nui).Quotas(tva.Key)
                    Else
                        e.Result = {"E", "Contul vânzări cu TVA " & tva.Key & "% nedefinit în BelriLix pentru AMEF " & z.Nui}
                        myCmd.Close() : cnSql.Close()
                        Exit Sub
                    End If
                    ' The rate must exist in Ciel even when its account is empty, because this
                    ' check comes before the empty-account test.
                    If Not vatquotas.ContainsKey(tva.Key) Then
                        e.Result = {"E", "Cota TVA " & tva.Key & "% nedefinită în Ciel"}
                        myCmd.Close() : cnSql.Close()
                        Exit Sub
                    End If
                    If cont = "" Then
                        'cota TVA nu e asociata unui cont si nu se exporta (altele)
                    Else
                        If Not zets(z.Nui).zets(z.ZNumber).iesiri.ContainsKey(tva.Key) Then
                            zets(z.Nui).zets(z.ZNumber).iesiri.Add(tva.Key, New oIes_saga())
                        End If
                        ' Totals are gross. For example, receipts of 119 (VAT 19) and 59.50 (VAT
                        ' 9.50) at 19% give total 178.50 and Vat 28.50, and the same amounts are
                        ' added to the Z totals.
                        zets(z.Nui).zets(z.ZNumber).iesiri(tva.Key).cont = cont
                        zets(z.Nui).zets(z.ZNumber).iesiri(tva.Key).total += tva.Value.valOp
                        zets(z.Nui).zets(z.ZNumber).iesiri(tva.Key).Vat += tva.Value.Vat
                        zets(z.Nui).zets(z.ZNumber).total += tva.Value.valOp
                        zets(z.Nui).zets(z.ZNumber).Vat += tva.Value.Vat
                    End If
                Next
            End If
        Next

        ' Deletion rebuilds the same grouping as the export, so only Zs from this month's receipts
        ' for the selected devices are affected.
        If e.Argument = "DEL" Then 'stergere z-uri generate si salvate in Ciel
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Ștergere"})
            For Each ame In zets
                For Each zet In ame.Value.zets
                    Dim nume = ""
                    ' The note number must be built exactly as in the add branch, or deletion will
                    ' not find the notes. Without ZWithNui, leading zeros are dropped
                    ' ("0042" gives "Z42"), and a non-numeric key gives "Z0".
                    If _currentFirm.ZWithNui Then
                        nume = "Z" & zet.Key & "-" & ame.Key
                    Else
                        Dim znr As Integer = 0
                        Integer.TryParse(zet.Key, znr)
                        nume = "Z" & znr.ToString
                    End If

                    ' Every parent matching the number and date is removed, together with its
                    ' AutoNumber row and its child notes, which are deleted first.
                    myCmd = DbQuery("SELECT Id,AutoNumber FROM AccountingNoteParents WHERE Number='" & Replace(nume, "'", "''") & "' AND Date='" & zet.Value.data & "'", cnSql)
                    Do While myCmd.Read
                        Dim myId = myCmd("Id")
                        Dim myAN = myCmd("AutoNumber")
                        DbExecute("DELETE FROM AccountingNoteParentAutoNumbers WHERE Id=" & myAN, cnSql)
                        DbExecute("DELETE FROM AccountingNotes WHERE ParentId=" & myId, cnSql)
                        DbExecute("DELETE FROM AccountingNoteParents WHERE Id=" & myId, cnSql)
                    Loop
                    ' A progress message is sent for each Z even when no matching note was found.
                    _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Șters " & nume})
                Next
            Next
            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, "Gata"})
        Else 'adaugare
            Dim nrz As Integer = 0
            Dim nz As Integer = 0
            ' One timestamp is shared by every row inserted in this run.
            Dim nowDate As String = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            _backgroundWorker.ReportProgress(0, {ProgressBarStyle.Marquee, "Export..."})
            nullcols.Clear()
            nullvals.Clear()
            For Each ame In zets
                For Each zet In ame.Value.zets
                    Dim nume = ""
                    If _currentFirm.ZWithNui Then
                        nume = "Z" & zet.Key & "-" & ame.Key
                    Else
                        Dim znr As Integer = 0
                        Integer.TryParse(zet.Key, znr)
                        nume = "Z" & znr.ToString
                    End If

                    ' A parent that already exists with the same number and date is left
                    ' untouched. Running the add again skips Zs already exported; run DEL first to
                    ' rewrite them.
                    myCmd = DbQuery("SELECT Id FROM AccountingNoteParents WHERE Number='" & Replace(nume, "'", "''") & "' AND Date='" & zet.Value.data & "'", cnSql)
                    If Not myCmd.Read Then
                        ' The new AutoNumber row's identity becomes the parent's AutoNumber. The
                        ' parent's own identity, nz, is the ParentId of every line below.
                        Dim lastInsertId = DbExecute("INSERT INTO AccountingNoteParentAutoNumbers default VALUES; SELECT SCOPE_IDENTITY() AS Id", cnSql)

                        'antet
                        nz = DbExecute("INSERT INTO AccountingNoteParents (AutoNumber, SourceTypeId, Date, Number, CurrencyId, ExchangeRate, CreatedBy, ModifiedBy, CreatedDate, ModifiedDate, EntryTypeId, " &
                    " WorksiteId, DueDate) VALUES (" & lastInsertId & ",428,'" & zet.Value.data & "','" & Replace(nume, "'", "''") & "',228,1,'" & guid & "','" & guid & "','" & nowDate & "','" & nowDate & "',454," & ame.Value.gest & ",'" & zet.Value.data & "'); SELECT SCOPE_IDENTITY() AS Id", cnSql)

                        'linii iesiri (servicii)
                        If _currentFirm.IncludeOutgoing Then
                            For Each tva In zet.Value.iesiri
                                ' Rates whose rounded gross total is not above myZzero produce no
                                ' lines.
                                If Math.Round(tva.Value.total, 2) > myZzero Then
                                    ' Values are formatted with _numberFormat because they are
                                    ' pasted directly into the SQL text. For example, total 119
                                    ' and Vat 19 give "100.00" on the sales line and "19.00" on
                                    ' the VAT line.
                                    Dim leiDesc As String = (tva.Value.total - tva.Value.Vat).ToString("F2", _numberFormat)
                                    Dim lei_tvaDesc As String = tva.Value.Vat.ToString("F2", _numberFormat)
                                    Dim luiDesc As String = tva.Value.total.ToString("F2", _numberFormat)

                                    Dim comments As String = "Vanzare cu TVA" & tva.Key & "% prin AMEF"
                                    Dim vatOptionId As Integer = 1
                                    ' The 0% rate uses VAT option 6; every other rate uses option
                                    ' 1.
                                    If tva.Key = 0 Then vatOptionId = 6
                                    DbExecute("INSERT INTO AccountingNotes (CurrencyId, DebtAccountId, CreditAccountId, VatQuotaId, VatOptionId, LookupTypeId, ValueLocalCurrency, GroupByCriteria, Comments, CreatedBy, ModifiedBy, CreatedDate, ModifiedDate, NrDoc, JournalId, DueDate, ParentId) " &
                                        "VALUES (228," & ame.Value.client & "," & tva.Value.cont & "," & vatquotas(CInt(tva.Key)) & "," & vatOptionId & ",433," & leiDesc & ",1,'" & comments & "','" & guid & "','" & guid & "','" & nowDate & "','" & nowDate & "','" & Replace(nume, "'", "''") & "',4,'" & zet.Value.data & "'," & nz & ")", cnSql)
                                    'linie TVA
                                    If lei_tvaDesc > 0 Then
                                        DbExecute("INSERT INTO AccountingNotes (CurrencyId, DebtAccountId, CreditAccountId, VatQuotaId, VatOptionId, LookupTypeId, ValueLocalCurrency, GroupByCriteria, Comments, CreatedBy, ModifiedBy, CreatedDate, ModifiedDate, NrDoc, JournalId, DueDate, ParentId) " &
                                    "VALUES (228," & ame.Value.client & "," & cont_4427 & "," & vatquotas(CInt(tva.Key)) & ",1,70," & lei_tvaDesc & ",1,'" & comments & "','" & guid & "','" & guid & "','" & nowDate & "','" & nowDate & "','" & Replace(nume, "'", "''") & "',2,'" & zet.Value.data & "'," & nz & ")", cnSql)
                                    End If
                                End If
                            Next
                        End If

                        'nota contabila pt incasari
                        Dim contn As String = ame.Value.client
                        ' When sales lines are not written, payments are credited to the 0% sales
                        ' account if that rate occurred, and otherwise to the client account.
                        If Not _currentFirm.IncludeOutgoing Then
                            If zet.Value.iesiri.ContainsKey(0) Then contn = zet.Value.iesiri(0).cont
                        End If
                        For Each tip In zet.Value.incasari
                            ' A payment whose account equals the credit account is skipped,
                            ' because it would debit and credit the same account.
                            If tip.Value.cont <> contn Then
                                Dim lui As String = tip.Value.total.ToString("F2", _numberFormat)
                                Dim comm As String = "Incasare persoane fizice " & afis_incas(tip.Key - 1)
                                DbExecute("INSERT INTO AccountingNotes (CurrencyId, IsDischargePrice, DebtAccountId, CreditAccountId, LookupTypeId, ValueLocalCurrency, GroupByCriteria, Comments, CreatedBy, ModifiedBy, CreatedDate, ModifiedDate, NrDoc, JournalId, DueDate, ParentId) " &
                                    "VALUES (228,0," & tip.Value.cont & "," & contn & ",433," & lui & ",0,'" & comm & "','" & guid & "','" & guid & "','" & nowDate & "','" & nowDate & "','" & Replace(nume, "'", "''") & "',4,'" & zet.Value.data & "'," & nz & ")", cnSql)
                            End If
                        Next
                        ' Only newly inserted Zs are counted. Progress is a share of all Zs; for
                        ' example, 3 of 12 gives 25. Zs that already existed leave the bar short
                        ' until the final 100.
                        nrz += 1
                        _backgroundWorker.ReportProgress(nrz / nzets * 100, {ProgressBarStyle.Blocks, "Export " & nume})
                    End If
                Next
            Next
            _backgroundWorker.ReportProgress(100, {ProgressBarStyle.Blocks, nrz & " Z-uri exportate"})
        End If

        ' This close runs only when neither branch exited early.
        myCmd.Close() : cnSql.Close()

        ' The "I" notice replaces the empty success result only when the export finished. It lists
        ' payment types whose amounts were left out.
        If gestiuniIncomplete <> "" Then
            e.Result = {"I", "Nu s-au exportat încasările " & gestiuniIncomplete & "conturile nefiind definite în BelriLix"}
        End If
    End Sub

End Class
