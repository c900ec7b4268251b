' Turns one row of text fields into an oRrol and adds its day counts to eight-slot totals in the
' dictionary v, both under the row's obl key and under "TOTAL". Whether a row counts depends on
' its end date and on the period fields sfluna, ultzi, myAn and myLuna, and neinst adds further
' columns. For xlsx output, rows can also be gathered into the caller's list. The other classes
' only hold data: oRrol is one parsed row, and oRtrz nests accounts (oRcnt), then days (oRdta),
' then movements (oRmsc), each level kept sorted by its key.
Imports MongoDB.Driver
Imports MongoDB.Bson
Imports proces

Partial Public Class Dialog13
    Inherits System.Windows.Forms.Form

    Partial Private Class oRdat

        Public Sub line(obl As String, gs As String(), Optional ByRef vt As List(Of oRrol) = Nothing)
            ' Only rows whose start or end date field is exactly ten characters long, the length
            ' of dd/MM/yyyy, are handled. gs must have at least 15 elements, and index 0 is never
            ' read.
            If gs(2).Length = 10 Or gs(3).Length = 10 Then
                Dim rol As New oRrol With {.firma = firma, .cui = cui, .obl = obl}

                If gs(1) <> "" Then rol.C1 = gs(1)
                If gs(2) <> "" Then
                    If gs(2).Contains("/") Then
                        ' The separator decides the pattern, and ParseExact throws a
                        ' FormatException on any other layout.
                        rol.C2 = Date.ParseExact(gs(2), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                    Else
                        rol.C2 = Date.ParseExact(gs(2), "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
                ' For "Neconfirmat" or an empty field, C3 stays Nothing, which is Date.MinValue.
                If gs(3) <> "" AndAlso gs(3) <> "Neconfirmat" Then
                    If gs(3).Contains("/") Then
                        rol.C3 = Date.ParseExact(gs(3), "dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                    Else
                        rol.C3 = Date.ParseExact(gs(3), "dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
                    End If
                End If
                If gs(4) <> "" Then rol.C4 = gs(4)
                If gs(5) <> "" Then rol.C5 = gs(5)
                ' These columns must hold whole numbers, because Convert.ToInt64 throws on text
                ' such as "2.5" even though the fields are Decimal.
                If gs(6) <> "" Then rol.C6 = Convert.ToInt64(gs(6))
                If gs(7) <> "" Then rol.C7 = Convert.ToInt64(gs(7))
                If gs(8) <> "" Then rol.C8 = Convert.ToInt64(gs(8))
                If gs(9) <> "" Then rol.C9 = Convert.ToInt64(gs(9))
                If gs(10) <> "" Then rol.C10 = gs(10)
                If gs(11) <> "" Then rol.C11 = Convert.ToInt64(gs(11))
                If gs(12) <> "" Then rol.C12 = Convert.ToInt64(gs(12))
                If gs(13) <> "" Then rol.C13 = Convert.ToInt64(gs(13))
                If gs(14) <> "" Then rol.C14 = gs(14)

                Dim datr As Date = rol.C3
                ' With sfluna set, any end date up to ultzi counts, including an unset
                ' Date.MinValue. Otherwise year and month must match, and 0 matches anything:
                ' myAn=2023 with myLuna=0 takes every month of 2023.
                Dim inPerioada As Boolean = (sfluna AndAlso datr <= ultzi) _
                    Or (Not sfluna AndAlso (myAn = datr.Year Or myAn = 0) AndAlso (myLuna = datr.Month Or myLuna = 0))

                If inPerioada Then
                    ' New keys start with eight zeroes. "TOTAL" is never added here, so it must
                    ' already be in v before the first call.
                    If Not v.ContainsKey(obl) Then v.Add(obl, {0, 0, 0, 0, 0, 0, 0, 0})

                    ' With myAn=0, non-SCIP rows use even slots and SCIP rows use the odd slot
                    ' next to them: 0/1 for norm "D", 2/3 for "M", 4/5 for any other norm, and 6/7
                    ' for C13.
                    If myAn = 0 Then
                        If rol.C14 = "SCIP" Then
                            Select Case rol.C4
                                Case "D"
                                    v(obl)(1) += rol.C7
                                    v("TOTAL")(1) += rol.C7
                                Case "M"
                                    v(obl)(3) += rol.C7
                                    v("TOTAL")(3) += rol.C7
                                Case Else
                                    v(obl)(5) += rol.C7
                                    v("TOTAL")(5) += rol.C7
                            End Select

                            ' With neinst, C8 goes into the "M" slot and C9 into the other-norm
                            ' slot of the same pair.
                            If neinst Then
                                v(obl)(3) += rol.C8
                                v("TOTAL")(3) += rol.C8

                                v(obl)(5) += rol.C9
                                v("TOTAL")(5) += rol.C9
                            End If

                            v(obl)(7) += rol.C13
                            v("TOTAL")(7) += rol.C13
                        Else
                            Select Case rol.C4
                                Case "D"
                                    v(obl)(0) += rol.C7
                                    v("TOTAL")(0) += rol.C7
                                Case "M"
                                    v(obl)(2) += rol.C7
                                    v("TOTAL")(2) += rol.C7
                                Case Else
                                    v(obl)(4) += rol.C7
                                    v("TOTAL")(4) += rol.C7
                            End Select

                            If neinst Then
                                v(obl)(2) += rol.C8
                                v("TOTAL")(2) += rol.C8

                                v(obl)(4) += rol.C9
                                v("TOTAL")(4) += rol.C9
                            End If

                            v(obl)(6) += rol.C13
                            v("TOTAL")(6) += rol.C13
                        End If
                    Else
                        ' For a given year, C6 goes to slot 0 for "D" and to slot 2 otherwise.
                        ' Slot 4 gets C11+C13 and slot 6 gets the rest, so C6=20, C11=5, C13=3
                        ' adds 8 and 12.
                        If rol.C4 = "D" Then
                            v(obl)(0) += rol.C6
                            v("TOTAL")(0) += rol.C6
                        Else
                            v(obl)(2) += rol.C6
                            v("TOTAL")(2) += rol.C6
                        End If

                        v(obl)(4) += rol.C11 + rol.C13
                        v(obl)(6) += rol.C6 - rol.C11 - rol.C13

                        v("TOTAL")(4) += rol.C11 + rol.C13
                        v("TOTAL")(6) += rol.C6 - rol.C11 - rol.C13

                        ' C8+C9 is added to both slot 2 and slot 6.
                        If neinst Then
                            v(obl)(2) += rol.C8 + rol.C9
                            v(obl)(6) += rol.C8 + rol.C9

                            v("TOTAL")(2) += rol.C8 + rol.C9
                            v("TOTAL")(6) += rol.C8 + rol.C9
                        End If

                        ' For DIM rows, C11 is taken back out of slots 0 and 4 whatever the norm
                        ' type. Continuing the example with norm "D", slot 0 ends at 15 and slot 4
                        ' at 3.
                        If rol.C10 = "DIM" Then
                            v(obl)(0) -= rol.C11
                            v("TOTAL")(0) -= rol.C11

                            v(obl)(4) -= rol.C11
                            v("TOTAL")(4) -= rol.C11
                        End If
                    End If
                End If

                ' With myAn=0 the row is listed even when it falls outside the period.
                If (inPerioada Or myAn = 0) AndAlso format = "xlsx" AndAlso Not IsNothing(vt) Then vt.Add(rol)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' C1 to C14 hold gs(1) to gs(14) in order. An unset date is Date.MinValue.
    ''' </summary>
    Private Class oRrol
        Public firma As String
        Public cui As String
        Public obl As String

        Public C1 As String = ""           'cod angajat
        Public C2 As Date = Nothing        'data incepere contract
        Public C3 As Date = Nothing        'data incetare contract
        Public C4 As String = ""           'tip norma
        Public C5 As String = ""           'tip luna
        Public C6 As Decimal = 0           'zile corespunzatoare contract
        Public C7 As Decimal = 0           'zile efective luna
        Public C8 As Decimal = 0           'zile instrainate
        Public C9 As Decimal = 0           'zile instrainate efective
        Public C10 As String = ""          'tip descriere enuclativa
        Public C11 As Decimal = 0          'zile efective luna pt. DIM
        Public C12 As Decimal = 0          'zile absente platite
        Public C13 As Decimal = 0          'zile INV anul curent
        Public C14 As String = ""          'cod activitate
    End Class

    ''' <summary>
    ''' The fields without As are typed Object.
    ''' </summary>
    Private Class oRnec
        Public firma = ""
        Public cui = ""
        Public data = ""
        Public v As New List(Of oVtva)
    End Class

    Private Class oRtrz
        Public firma = ""
        Public cui = ""
        ''' <summary>
        ''' Accounts are ordered by the ordinal order of their string key.
        ''' </summary>
        Public conts As New SortedDictionary(Of String, oRcnt)
    End Class

    Private Class oRcnt
        Public cn As String = ""
        Public sold As Decimal = 0
        ''' <summary>
        ''' Defaults to the date the object is created.
        ''' </summary>
        Public data As Date = Date.Today
        ''' <summary>
        ''' Days are kept in ascending date order.
        ''' </summary>
        Public days As New SortedDictionary(Of Date, oRdta)
    End Class

    Private Class oRdta
        Public miscs As New List(Of oRmsc)
    End Class

    Private Class oRmsc
        Public nrdoc As String = ""
        ''' <summary>
        ''' Date.MinValue means no document date was set, while databan is kept as plain text.
        ''' </summary>
        Public datadoc As Date = Date.MinValue
        Public databan As String = ""
        Public nrrefdest As String = ""
        Public ibanbfpl As String = ""
        Public bancabfpl As String = ""
        Public cui As String = ""
        Public numepb As String = ""
        Public sumad As Decimal = 0
        Public sumac As Decimal = 0
        Public sold As Decimal = 0
        Public codcontract As String = ""
        Public randcontract As String = ""
        Public codprogram As String = ""
        Public explicatii As String = ""
    End Class
End Class
