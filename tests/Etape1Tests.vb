''' <summary>Step 1: the identity, the step bar, the notices and the sidebar.</summary>
Public Class Etape1Tests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub ShowsAndSavesTheIdentity()
        Dim page = Open(Links("101"))
        Assert.Contains("<span class=""brand etape success""><span class=""badge badge-info"">1</span>", page.Html)
        Assert.DoesNotContain("alert-warning", page.Html)
        Assert.Contains("N° Dossier : <strong> 101</strong>", page.Html)
        Assert.Contains("Claire Martin", page.Html)
        Assert.Contains("https://questionnaire.ecole.example/?q=Q1&e=1001&d=20261201", page.Html)
        Assert.Equal("Mme", page.Field("Civ"))
        Assert.Equal("12/04/1999", page.Field("DatNai"))
        Assert.Equal("FRA", page.Field("PayNat"))
        Assert.Equal("N4", page.Field("DipNivEtu"))

        page = page.Submit(New Dictionary(Of String, String) From {{"Pre", "Annie"}, {"Vil", "Villeurbanne"}})
        Assert.Contains("etape2.aspx", page.Url)
        Assert.Contains("BTS Commerce international", page.Html)
        Assert.Equal("MADAME DURAND ANNIE|1|Villeurbanne", Scalar("SELECT DesAdr || '|' || StaAdr || '|' || Vil FROM ProEle WHERE ProEle = 1001"))
        page = Open(page.Link("etape1.aspx"))
        Assert.Equal("Annie", page.Field("Pre"))
    End Sub
End Class
