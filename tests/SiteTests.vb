''' <summary>The site answers, and a failing request ends on the error page.</summary>
Public Class SiteTests
    <Fact>
    Public Sub ErrorPageAnswersAndFailuresEndOnIt()
        Dim page = Open("erreur.aspx")
        Assert.Contains("Une erreur est survenue", page.Html)

        For Each failing In {"absente.aspx", "services/handlerMedia.ashx", "etape1.aspx?v=abc"}
            page = Open(failing)
            Assert.Contains("erreur.aspx", page.Url)
            Assert.Contains("Une erreur est survenue", page.Html)
            Assert.DoesNotContain("Exception", page.Html)
        Next
    End Sub
End Class
