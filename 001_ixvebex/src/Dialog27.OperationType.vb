' When the operation type changes, this handler rebuilds the operation-purpose and partner-country
' combo boxes from parallel code and label arrays in ex, and keeps each earlier selection if it is
' still offered. The loaded flag is cleared while the lists are rebound, so the handler does
' nothing if it fires again during the rebuild, and it is set back at the end.
Partial Public Class Dialog27
    Inherits System.Windows.Forms.Form

    Private Sub codTipOperatiune_CheckedChanged(sender As Object, e As EventArgs) Handles codTipOperatiune.SelectedIndexChanged
        If loaded Then
            loaded = False
            ' Any type other than 10, 20 or 30 offers only code 9999.
            Dim coduri = {"9999"}
            Dim tipOperatiune = codTipOperatiune.SelectedValue
            If tipOperatiune = "10" Then
                coduri = {"101", "201", "301", "401", "501", "601", "703", "801", "802", "901", "1001", "1101", "9901"}
            ElseIf tipOperatiune = "20" Then
                coduri = {"101", "301", "703", "801", "802", "9901"}
            ElseIf tipOperatiune = "30" Then
                coduri = {"101", "704", "705", "9901"}
            End If
            Dim cso_d = New Dictionary(Of String, String)
            ' ex.cso_d holds the codes and ex.cso_ro the labels at the same index. Dictionary.Add
            ' throws if a code appears twice.
            For i = 0 To ex.cso_d.Length - 1
                If Array.IndexOf(coduri, ex.cso_d(i)) >= 0 Then
                    cso_d.Add(ex.cso_d(i), ex.cso_ro(i))
                End If
            Next
            ' The old value is saved first because setting DataSource resets the selection.
            Dim cso_old = codScopOperatiune.SelectedValue
            With codScopOperatiune
                .DataBindings.Clear()
                .DataSource = New BindingSource(cso_d, Nothing)
                .DisplayMember = "Value"
                .ValueMember = "Key"
                .SelectedIndex = 0
            End With
            codScopOperatiune.SelectedValue = cso_old
            ' An old code that is not in the new list leaves nothing selected. In VB, Nothing
            ' compares equal to "", so the first entry is chosen.
            If codScopOperatiune.SelectedValue = "" Then
                codScopOperatiune.SelectedIndex = 0
            End If


            Dim tar_d = New Dictionary(Of String, String)
            For i = 0 To ex.tar_d.Length - 1
                Dim ok = False
                ' Types 10–70 accept only the listed codes, which leave out RO. Types 40 and 50
                ' accept only codes outside a longer list that adds RO and GR. Type 30 accepts
                ' only RO.
                Select Case codTipOperatiune.SelectedValue
                    Case "10", "12", "14", "20", "22", "24", "60", "70"
                        ok = Array.IndexOf({"AT", "BE", "BG", "CZ", "CY", "DE", "DK", "EE", "EL", "ES", "FI", "HR", "HU", "IE", "IT", "FR", "LV", "LT", "LU", "MT", "NL", "PL", "PT", "SI", "SE", "SK", "XI"}, ex.tar_d(i)) >= 0
                    Case "40", "50"
                        ok = Array.IndexOf({"AT", "BE", "BG", "CZ", "CY", "DE", "DK", "EE", "EL", "GR", "ES", "FI", "HR", "HU", "IE", "IT", "FR", "LV", "LT", "LU", "MT", "NL", "PL", "PT", "RO", "SI", "SE", "SK", "XI"}, ex.tar_d(i)) = -1
                    Case "30"
                        ok = "RO" = ex.tar_d(i)
                End Select
                If ok Then tar_d.Add(ex.tar_d(i), ex.tar_ro(i))
            Next
            Dim tar = partenerComercialcodTara.SelectedValue
            With partenerComercialcodTara
                .DataBindings.Clear()
                .DataSource = New BindingSource(tar_d, Nothing)
                .DisplayMember = "Value"
                .ValueMember = "Key"
                .SelectedIndex = 0
            End With
            ' The earlier country is restored only when one was selected.
            If Not IsNothing(tar) Then
                partenerComercialcodTara.SelectedValue = tar
            End If
            If partenerComercialcodTara.SelectedValue = "" Then
                partenerComercialcodTara.SelectedIndex = 0
            End If
            loaded = True
        End If
    End Sub

End Class
