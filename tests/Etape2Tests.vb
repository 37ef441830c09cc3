Imports System.Text.RegularExpressions

''' <summary>Step 2: the course and its options.</summary>
Public Class Etape2Tests
    Public Sub New()
        Reset()
    End Sub

    <Fact>
    Public Sub ChoosesACourseAndItsOptions()
        Dim page = GoToStep("101", 2)
        ' Removing the style in front of the id lets the assertion hold whether or not BTSCOM's
        ' options block carries a display:block style. It needs only the id followed by a space.
        Assert.Contains("id=""Options_BTSCOM"" ", page.Html.Replace("style=""display:block;"" id", "id"))
        Assert.Contains("style=""display:none;"" id=""Options_CAPPET""", page.Html)
        Assert.Contains("onchange=""DI.options(this.value)""", page.Html)

        ' Option checkboxes are named "course|option". This posts course CAPPET with two of its
        ' options ticked.
        page = page.Submit(New Dictionary(Of String, String) From {{"Fmt", "CAPPET"}, {"CAPPET|OPTSEC", "OPTSEC"}, {"CAPPET|OPTNUT", "OPTNUT"}})
        Assert.Contains("etape3.aspx", page.Url)
        Assert.Contains("Paiement comptant", page.Html)

        page = Open(page.Link("etape2.aspx"))
        Assert.Equal("CAPPET", page.Field("Fmt"))
        ' Fields keeps only ticked checkboxes, so the keys containing "|" are the stored options.
        ' They are sorted so the comparison does not depend on page order.
        Assert.Equal({"CAPPET|OPTNUT", "CAPPET|OPTSEC"}, page.Fields().Keys.Where(Function(k) k.Contains("|")).OrderBy(Function(k) k))
        Assert.Contains("style=""display:block;"" id=""Options_CAPPET""", page.Html)
        Assert.Contains("<span class=""brand etape validate""><span class=""badge "">1</span>", page.Html)
    End Sub

    <Fact>
    Public Sub KeepsOnlyTheOptionsOfTheChosenCourse()
        ' This adds a CAP course to request 101's list. The posted CAPPET option belongs to
        ' another course, so only the single row "CAP" with an empty option is stored, and
        ' group_concat yields "CAP|".
        Execute("INSERT INTO ProConEnsFmt VALUES (101, 'CAP', '', 'F', 'CAP Cuisine', 1500)")
        Dim page = GoToStep("101", 2).Submit(New Dictionary(Of String, String) From {{"Fmt", "CAP"}, {"CAPPET|OPTSEC", "OPTSEC"}})
        Assert.Contains("etape3.aspx", page.Url)
        Assert.Equal("CAP|", Scalar("SELECT group_concat(Fmt || '|' || UniFmt) FROM ProUniFmt WHERE ProConEns = 101"))
    End Sub

    <Fact>
    Public Sub LockedRequestShowsTheStoredChoiceDisabled()
        Dim page = Open(Open(Links("103")).Link("etape2.aspx"))
        ' The two alternatives accept "disabled" before or after the Fmt name inside the select
        ' tag.
        Assert.Matches("<select[^>]*disabled[^>]*Fmt|<select[^>]*Fmt[^>]*disabled", page.Html)
        Assert.Matches("disabled=""disabled"" name=""CAPPET\|OPTSEC"" value=""OPTSEC""\s+checked", page.Html)
        ' Nothing removes the option field from the post, as unticking it would. The locked
        ' request still keeps its stored OPTSEC row, counted as 1.
        page.Submit(New Dictionary(Of String, String) From {{"CAPPET|OPTSEC", Nothing}})
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ProUniFmt WHERE ProConEns = 103 AND UniFmt = 'OPTSEC'"))
        Assert.Contains("Modalité règlement", Open(page.Link("etape3.aspx")).Html)
    End Sub
End Class
