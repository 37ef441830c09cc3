Imports System.Text.RegularExpressions

''' <summary>Step 3: the formula or the Franfinance proposal, the payment modes and the due day.</summary>
Public Class Etape3Tests
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' This returns the values of the radio inputs named "formule" in page order. The pattern needs
    ''' the name attribute to come before value.
    ''' </summary>
    Private Shared Function Radios(page As Page) As String()
        Return Regex.Matches(page.Html, "<input type=""radio""[^>]*name=""formule""[^>]*value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub ChoosesAFormulaAndThePaymentModes()
        ' Request 101 offers cash payment and a discount column but no 20-month formula. The
        ' payment modes default to VIR and PRL, and the due-day list starts with an empty
        ' "Sélectionnez" option and has no day 20.
        Dim page = GoToStep("101", 3)
        Assert.Contains("Paiement comptant", page.Html)
        Assert.DoesNotContain("Paiement en 20 mensualités", page.Html)
        Assert.Contains("<th>Remise</th>", page.Html)
        Assert.Equal("VIR", page.Field("ModRegAco"))
        Assert.Equal("PRL", page.Field("ModRegMen"))
        Assert.Contains("<option value="""">S&#233;lectionnez</option>", page.Html)
        Assert.DoesNotContain("<option value=""20"">", page.Html)

        ' The second radio is the formula the row expects as ForFin 2 with 10 monthly payments.
        ' The row "2|10|CHQ|VIR|15|4" checks the posted modes and due day and sets EtaDI to 4.
        page = page.Submit(New Dictionary(Of String, String) From {{"formule", Radios(page)(1)}, {"ModRegAco", "CHQ"}, {"ModRegMen", "VIR"}, {"JouEch", "15"}})
        Assert.Contains("etape4.aspx", page.Url)
        Assert.Equal("2|10|CHQ|VIR|15|4", Scalar("SELECT ForFin || '|' || NomMen || '|' || ModRegAco || '|' || ModRegMen || '|' || JouEch || '|' || EtaDI FROM ProConEns WHERE ProConEns = 101"))

        page = Open(page.Link("etape3.aspx"))
        ' The checked radio carries rel="10", the count of monthly payments, and the page script
        ' receives the same number as DI.nomMen.
        Assert.Matches("rel=""10""\s+value=""[^""]+"" checked", page.Html)
        Assert.Contains("DI.nomMen = 10;", page.Html)
        Assert.Equal("CHQ", page.Field("ModRegAco"))
    End Sub

    <Fact>
    Public Sub RefusesAMissingFormula()
        ' A submit with no change posts no formule value, because no radio is checked. The page
        ' stays on step 3 and ForFin stays NULL, which Scalar turns into "".
        Dim page = GoToStep("101", 3).Submit()
        Assert.Contains("etape3.aspx", page.Url)
        Assert.Contains("Veuillez choisir une formule de financement.", page.Html)
        Assert.Equal("", Scalar("SELECT ForFin FROM ProConEns WHERE ProConEns = 101"))
    End Sub

    <Fact>
    Public Sub LockedRequestShowsTheFormulasOfMode1Disabled()
        ' The locked request 103 is walked through page links only. Its step 3 shows the mode-1
        ' formulas with disabled radios and no discount column.
        Dim page = Open(Open(Open(Links("103")).Link("etape2.aspx")).Link("etape3.aspx"))
        Assert.Contains("Paiement en 6 mensualités", page.Html)
        Assert.Contains("class=""forfinRad"" disabled=""disabled""", page.Html)
        Assert.DoesNotContain("Remise", page.Html)
        Assert.Contains("Récapitulatif", Open(page.Link("etape4.aspx")).Html)
    End Sub

    <Fact>
    Public Sub ChoosesAFranfinanceProposal()
        ' Request 102 has financing proposals instead of formulas. Both proposal boxes start
        ' checked and give exactly two radios.
        Dim page = GoToStep("102", 3)
        Assert.Contains("name=""formule1"" class=""forfin"" checked", page.Html)
        Assert.Contains("name=""formule2"" class=""forfin"" checked", page.Html)
        Assert.Equal(2, Radios(page).Length)

        ' Choosing the second proposal stores ForFin 12 and flags only ProFin row 4 with Chk.
        page = page.Submit(New Dictionary(Of String, String) From {{"formule", Radios(page)(1)}, {"ModRegAco", "CHQ"}})
        Assert.Contains("etape4.aspx", page.Url)
        Assert.Equal("12", Scalar("SELECT ForFin FROM ProConEns WHERE ProConEns = 102"))
        Assert.Equal("4", Scalar("SELECT group_concat(Ind) FROM ProFin WHERE Chk = 1"))

        page = Open(page.Link("etape3.aspx"))
        Assert.Matches("value=""" & Regex.Escape(Radios(page)(1)) & """ checked", page.Html)
        ' Switching to the first proposal clears the earlier flag, leaving only row 3 checked.
        page.Submit(New Dictionary(Of String, String) From {{"formule", Radios(page)(0)}, {"ModRegAco", "CHQ"}})
        Assert.Equal("3", Scalar("SELECT group_concat(Ind) FROM ProFin WHERE Chk = 1"))
    End Sub
End Class
