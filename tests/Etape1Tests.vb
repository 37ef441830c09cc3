''' <summary>Step 1: the identity, the step bar, the notices and the sidebar.</summary>
Public Class Etape1Tests
    ''' <summary>
    ''' The constructor runs Reset, and xUnit builds a new instance of the class for each test.
    ''' Every test therefore starts from the sample database and an empty mail folder, whatever
    ''' earlier tests saved.
    ''' </summary>
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub ShowsAndSavesTheIdentity()
        ' Request 101 is not locked, so step 1 shows the step bar with step 1 current and no
        ' warning alert.
        Dim page = Open(Links("101"))
        Assert.Contains("<span class=""brand etape success""><span class=""badge badge-info"">1</span>", page.Html)
        Assert.DoesNotContain("alert-warning", page.Html)
        Assert.Contains("N° Dossier : <strong> 101</strong>", page.Html)
        Assert.Contains("Claire Martin", page.Html)
        Assert.Contains("https://questionnaire.ecole.example/?q=Q1&e=1001&d=20261201", page.Html)
        ' Field finds the posted name that ends in "$Civ", so the test can use the control id
        ' without the ASP.NET container prefix.
        Assert.Equal("Mme", page.Field("Civ"))
        Assert.Equal("12/04/1999", page.Field("DatNai"))
        Assert.Equal("FRA", page.Field("PayNat"))
        Assert.Equal("N4", page.Field("DipNivEtu"))

        ' Only the first name and the town change, and every other field is posted as rendered.
        ' The expected DesAdr "MADAME DURAND ANNIE" shows that the address designation is rebuilt
        ' in upper case from the new first name.
        page = page.Submit(New Dictionary(Of String, String) From {{"Pre", "Annie"}, {"Vil", "Villeurbanne"}})
        Assert.Contains("etape2.aspx", page.Url)
        Assert.Contains("BTS Commerce international", page.Html)
        Assert.Equal("MADAME DURAND ANNIE|1|Villeurbanne", Scalar("SELECT DesAdr || '|' || StaAdr || '|' || Vil FROM ProEle WHERE ProEle = 1001"))
        ' Reopening step 1 through step 2's link proves the first name was stored, not just echoed
        ' back in the post.
        page = Open(page.Link("etape1.aspx"))
        Assert.Equal("Annie", page.Field("Pre"))
    End Sub
End Class

Public Class Etape1BranchTests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub RefusedIdentityStaysWithTheMessage()
        ' The empty name is refused on the server. The page stays on step 1, the error reaches the
        ' page script through DI.error.read, and the stored name is unchanged.
        Dim page = Open(Links("101")).Submit(New Dictionary(Of String, String) From {{"Nom", ""}})
        Assert.Contains("etape1.aspx", page.Url)
        Assert.Contains("DI.error.read([{FieldName:""Nom"",Description:""Le nom est obligatoire.""}]", page.Html)
        Assert.Equal("Durand", Scalar("SELECT Nom FROM ProEle WHERE ProEle = 1001"))
    End Sub

    <Fact>
    Public Sub LockedRequestSavesNothingAndLinksToStep2()
        Dim page = Open(Links("103"))
        Assert.Contains("La demande d'inscription est verrouillée", page.Html)
        Assert.Matches("id=""ctl00_ContentPlaceHolder1_Nom""[^>]*disabled", page.Html)
        Assert.DoesNotContain("type=""submit""", page.Html)

        ' Nom is disabled, so Fields leaves it out. The full control name adds it back, yet the
        ' stored name stays "Bernard" and the post still moves on to step 2.
        Dim posted = page.Submit(New Dictionary(Of String, String) From {{"ctl00$ContentPlaceHolder1$Nom", "Autre"}})
        Assert.Equal("Bernard", Scalar("SELECT Nom FROM ProEle WHERE ProEle = 1003"))
        Assert.Contains("etape2.aspx", posted.Url)

        Dim etape2 = Open(page.Link("etape2.aspx"))
        Assert.Contains("<span class=""badge badge-info"">2</span>", etape2.Html)
        Assert.Contains("CAP Petite enfance", etape2.Html)

        Assert.Contains("Vous êtes en mode lecture", Open(Links("101 mode=1")).Html)
    End Sub

    <Fact>
    Public Sub AbroadProspectSeesTheAdvisorPhoneWithTheCountryCode()
        ' Request 102 is abroad, so the advisor phone "0145678901" loses its leading 0 and gets
        ' "0033", giving "0033145678901".
        Assert.Contains("icon-map-marker""></i>0033145678901</p>", Open(Links("102")).Html)
        Assert.Contains("icon-map-marker""></i>0145678901</p>", Open(Links("101")).Html)
    End Sub
End Class
