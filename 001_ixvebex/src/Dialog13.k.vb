Partial Public Class Dialog13
    ''' <summary>The order of the treasury report's companies: by name, then by CIF.</summary>
    Private Class k
        Public Shared Function sort_rtrz(x As oRtrz, y As oRtrz) As Integer
            Dim c = String.Compare(x.firma, y.firma, StringComparison.CurrentCultureIgnoreCase)
            Return If(c <> 0, c, String.Compare(x.cui, y.cui))
        End Function
    End Class
End Class
