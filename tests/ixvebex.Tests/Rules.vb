' Checks two rules on a fresh proces: verif_cif accepting or refusing identification numbers by
' their digits, and init connecting to the database that the Setup's url names.
Imports Xunit

''' <summary>The rules that the jobs rest on, through proces's own code.</summary>
Public Class Rules
    <Fact>
    Public Sub VerifCifChecksDigits()
        Dim p As New proces
        ' The "RO " prefix is accepted along with the digits, while changing the last digit makes
        ' the same number fail.
        Assert.True(p.verif_cif("RO 1590082"))
        Assert.False(p.verif_cif("1590083"))
        Assert.True(p.verif_cif("1800101221144"))
        Assert.False(p.verif_cif("0159008"))
    End Sub

    <Fact>
    Public Sub InitConnectsAndReadsSettings()
        Using s As New Setup
            Assert.NotNull(s.pr.db)
            ' Setup gives each test its own database name in the url.
            Assert.Equal(New MongoDB.Driver.MongoUrl(s.url).DatabaseName, s.pr.db.DatabaseNamespace.DatabaseName)
            Assert.EndsWith("IxveBex\", s.pr.AppData)
        End Using
    End Sub
End Class
