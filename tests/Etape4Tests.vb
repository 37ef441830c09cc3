Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>Steps 4 and 5: the summary, the attachments, sending the request, the confirmation.</summary>
Public Class Etape4Tests
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Every attachment except .txt files is sent with these bytes; the download test compares the
    ''' stored file against them.
    ''' </summary>
    Public Shared ReadOnly Pdf As Byte() = Text.Encoding.ASCII.GetBytes("%PDF-1.4 piece jointe")

    ''' <summary>
    ''' The slot follows each name's position: Files("a.pdf", "", "b.jpg") fills PieJoi1 and PieJoi3
    ''' and skips PieJoi2. Names ending in ".txt" get the bytes "texte" and all others the Pdf
    ''' bytes.
    ''' </summary>
    Public Shared Function Files(ParamArray slots As String()) As Dictionary(Of String, Tuple(Of String, Byte()))
        Return slots.Select(Function(s, i) Tuple.Create("PieJoi" & (i + 1), s)).Where(Function(s) s.Item2 <> "").ToDictionary(
            Function(s) s.Item1, Function(s) Tuple.Create(s.Item2, If(s.Item2.EndsWith(".txt"), Text.Encoding.ASCII.GetBytes("texte"), Pdf)))
    End Function

    ''' <summary>Step 4 of a request, its formula or proposal chosen on step 3.</summary>
    Public Shared Function Etape4(request As String) As Page
        ' The helper walks to step 3 unchanged, then picks the first formule radio with payment by
        ' CHQ. The same code works for both formulas and financing proposals.
        Dim etape3 = GoToStep(request, 3)
        Dim formule = Regex.Match(etape3.Html, "name=""formule""[^>]*value=""([^""]*)""").Groups(1).Value
        Return etape3.Submit(New Dictionary(Of String, String) From {{"formule", formule}, {"ModRegAco", "CHQ"}})
    End Function

    ''' <summary>
    ''' Both consent boxes are ticked, which sending the request needs.
    ''' </summary>
    Private Shared ReadOnly Sent As New Dictionary(Of String, String) From {{"AutCer", "on"}, {"AutRec", "on"}}

    <Fact>
    Public Sub SendsTheRequestWithItsAttachments()
        Dim page = Etape4("101")
        Assert.Contains("Mme Durand Anne", page.Html)
        Assert.Contains("BTS Commerce international", page.Html)
        Assert.Contains("400,00 €", page.Html)
        Assert.Contains("Paiement comptant", page.Html)
        ' Request 101 has five attachment slots, numbered up to "Pièce N°5".
        Assert.Equal(5, Regex.Matches(page.Html, "type=""file""").Count)
        Assert.Contains("<label>Pièce N°5</label>", page.Html)

        ' With no consent ticked, the page stays on step 4 and the error names AutCer.
        Dim refused = page.Submit()
        Assert.Contains("etape4.aspx", refused.Url)
        Assert.Contains("{FieldName:""AutCer""", refused.Html)
        ' A .txt attachment is refused, so EtaVal stays 0 and nothing is sent.
        refused = page.Submit(Sent, Files("notes.txt"))
        Assert.Contains("Le type de fichier n\u0027est pas autorisé.", refused.Html)
        Assert.Equal("0", Scalar("SELECT EtaVal FROM ProConEns WHERE ProConEns = 101"))

        ' The two files are stored as "101-" plus a 36-character lowercase GUID and their own
        ' extension, and the third slot stays empty. EtaDI becomes 5, EtaVal 1 and AutRec 1, and
        ' one ProEleEma row is added.
        Dim etape5 = page.Submit(Sent, Files("releve.pdf", "photo.jpg"))
        Assert.Contains("etape5.aspx", etape5.Url)
        Assert.Contains("a bien été envoyée", etape5.Html)
        Assert.Contains("href=""etape1.aspx?v=", etape5.Html)
        Assert.Matches("101-[0-9a-f-]{36}\.pdf\|101-[0-9a-f-]{36}\.jpg\|\|5\|1\|1", Scalar("SELECT PieJoi1 || '|' || PieJoi2 || '|' || PieJoi3 || '|' || EtaDI || '|' || EtaVal || '|' || AutRec FROM ProConEns WHERE ProConEns = 101"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ProEleEma WHERE ProEle = 1001"))
        ' The two mails are a confirmation from the advisor to the prospect and a notice from
        ' NoReply to the advisor. Assert.Single checks that each occurs exactly once.
        Dim mails = SentMails()
        Assert.Equal(2, mails.Length)
        Dim confirmation = Assert.Single(mails, Function(m) m.Contains("From: claire.martin@ecole.example") AndAlso m.Contains("To: anne.durand@mail.example"))
        Assert.Contains("<p>Mme Durand Anne,</p>", confirmation)
        Assert.Contains("Votre conseiller vous recontactera.<br/><table class=""table recapitulatif"">", confirmation)
        Assert.Contains("Ecole DrataVik - 12 rue des Ecoles", confirmation)
        Assert.Single(mails, Function(m) m.Contains("From: NoReply@ecole.example") AndAlso m.Contains("To: claire.martin@ecole.example"))

        ' After sending, step 4 shows the request as sent, links both attachments through
        ' handlerMedia and disables consent. A further post sends no third mail.
        page = Open(etape5.Link("etape4.aspx"))
        Assert.Contains("La demande d'inscription est envoyée.", page.Html)
        Assert.Equal(2, Regex.Matches(page.Html, "class=""pj-lien"" href=""\.\./services/handlerMedia\.ashx\?v=").Count)
        Assert.Matches("id=""ctl00_ContentPlaceHolder1_AutCer""[^>]*disabled", page.Html)
        page.Submit(Sent, Files("autre.pdf"))
        Assert.Equal(2, SentMails().Length)
    End Sub

    <Fact>
    Public Sub AdvisorWithoutEmailIsNotifiedThroughTheSchool()
        ' With the advisor's email emptied, the notice goes to the school's contact address.
        Execute("UPDATE TelCon SET Ema = '' WHERE TelCon = 'TC01'")
        Dim etape5 = Etape4("101").Submit(Sent, Files("releve.pdf"))
        Assert.Contains("etape5.aspx", etape5.Url)
        Assert.Single(SentMails(), Function(m) m.Contains("From: NoReply@ecole.example") AndAlso m.Contains("To: contact@ecole.example"))
    End Sub

    <Fact>
    Public Sub FranfinanceRequestNeedsItsDocumentsAndNotifiesFranfinance()
        Dim page = Etape4("102")
        ' Request 102 needs ten attachments, with labels for the borrower's documents, and links
        ' the pre-filled quote through handlerMedia.
        Assert.Equal(10, Regex.Matches(page.Html, "type=""file""").Count)
        Assert.Contains("<label>Emprunteur - Justificatif de domicile *</label>", page.Html)
        Assert.Contains("handlerMedia.ashx?v=", page.Html)

        ' New Byte(3000000) holds 3,000,001 bytes, which is over the size limit, so the request is
        ' not sent.
        Dim tooBig = page.Submit(Sent, New Dictionary(Of String, Tuple(Of String, Byte())) From {{"PieJoi1", Tuple.Create("dossier.pdf", New Byte(3000000) {})}})
        Assert.Contains("Le poids max est dépassé.", tooBig.Html)
        Assert.Equal("0", Scalar("SELECT EtaVal FROM ProConEns WHERE ProConEns = 102"))

        ' Filling all ten slots sends the request, and one mail goes from the school contact to
        ' the financing body's address.
        Dim etape5 = page.Submit(Sent, Files(Enumerable.Range(1, 10).Select(Function(i) "piece" & i & ".pdf").ToArray()))
        Assert.Contains("etape5.aspx", etape5.Url)
        Assert.Single(SentMails(), Function(m) m.Contains("From: contact@ecole.example") AndAlso m.Contains("To: dossiers@franfinance.example"))
    End Sub

    <Fact>
    Public Sub IncompleteIdentityIsShownAndNotSent()
        ' The step 4 link is collected before EtaVer is cleared. Reopening the page then lists the
        ' missing postal code and town, the post does not send the request, and no mail is
        ' written.
        Dim link = Open(Open(Open(Links("103")).Link("etape2.aspx")).Link("etape3.aspx")).Link("etape4.aspx")
        Execute("UPDATE ProConEns SET EtaVer = 0 WHERE ProConEns = 103")
        Dim page = Open(link)
        Assert.Contains("Le code postal est obligatoire.<br/>La ville est obligatoire.<br/>", page.Html)
        page.Submit(Sent, Files("releve.pdf"))
        Assert.Equal("0", Scalar("SELECT EtaVal FROM ProConEns WHERE ProConEns = 103"))
        Assert.Empty(SentMails())
    End Sub
End Class
