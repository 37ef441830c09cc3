Imports System.IO
Imports System.IO.Compression
Imports System.Text.RegularExpressions

''' <summary>handlerMedia: the stored attachments and the pre-filled Franfinance quote.</summary>
Public Class HandlerTests
    Public Sub New()
        Reset()
    End Sub

    ''' <summary>The strings that the PDF's content streams show, "|" between them.</summary>
    Private Shared Function PdfText(pdf As Byte()) As String
        ' Code page 1252 reads each byte as one character, so the regex finds stream markers and
        ' GetBytes gives back the stream bytes.
        Dim raw = Text.Encoding.GetEncoding(1252).GetString(pdf)
        Dim shown As New List(Of String)
        For Each stream As Match In Regex.Matches(raw, "stream\r?\n(.*?)\r?\nendstream", RegexOptions.Singleline)
            Dim data = Text.Encoding.GetEncoding(1252).GetBytes(stream.Groups(1).Value)
            Dim content = stream.Groups(1).Value
            Try
                ' Skipping the first two bytes drops the zlib header so DeflateStream can inflate
                ' the raw data. A stream that is not deflated throws InvalidDataException and
                ' keeps its undecoded text.
                Using inflate As New DeflateStream(New MemoryStream(data, 2, data.Length - 2), CompressionMode.Decompress), reader As New StreamReader(inflate, Text.Encoding.GetEncoding(1252))
                    content = reader.ReadToEnd()
                End Using
            Catch ex As InvalidDataException
            End Try
            ' This captures each string shown by a Tj operator, allowing escaped characters.
            ' Non-breaking spaces, such as the thousands separator in "3 600,00 €", become plain
            ' spaces.
            shown.AddRange(Regex.Matches(content, "\(((?:[^()\\]|\\.)*)\)\s*Tj").Cast(Of Match).Select(Function(m) m.Groups(1).Value.Replace(ChrW(160), " ")))
        Next
        Return String.Join("|", shown)
    End Function

    <Fact>
    Public Sub AttachmentDownloadsAsStored()
        ' The attachment link on the reopened step 4 serves the stored bytes unchanged, with the
        ' stored file name in the content-disposition header.
        Dim etape5 = Etape4Tests.Etape4("101").Submit(New Dictionary(Of String, String) From {{"AutCer", "on"}}, Etape4Tests.Files("releve.pdf"))
        Dim response = Download(Open(etape5.Link("etape4.aspx")).Link("services/handlerMedia.ashx"))
        Assert.Equal(Etape4Tests.Pdf, response.Content.ReadAsByteArrayAsync().Result)
        Assert.Equal("attachment; filename=" & Scalar("SELECT PieJoi1 FROM ProConEns WHERE ProConEns = 101"), response.Content.Headers.GetValues("content-disposition").Single())
    End Sub

    <Fact>
    Public Sub QuoteIsFilledWithTheRequestAndTheChosenProposal()
        Dim etape4 = Etape4Tests.Etape4("102")
        Dim quote = PdfText(Download(etape4.Link("services/handlerMedia.ashx")).Content.ReadAsByteArrayAsync().Result)
        ' The quote text gets a leading "|" so the first expected item also sits between
        ' separators. The expected line ends with today's date, formatted as the handler writes
        ' it.
        Assert.Contains("|M. Peeters Luc|BTS Gestion de la PME|3 600,00 €|Claire Martin|Tel:0145678901|@:claire.martin@ecole.example|TC:TC01-DI:102-Ele :1002-" & Date.Today.ToString("dd/MM/yyyy") & "|", "|" & quote)
        ' Each proposal row lists months, rate, effective rate, monthly payment, cost and total,
        ' for example 12 months at 280,80 € with a total of 3 669,60 €.
        For Each row In {"|24|5,9%|6,07%|159,40 €|225,60 €|3 825,60 €|", "|12|3,9%|3,97%|280,80 €|69,60 €|3 669,60 €|", "|36|6,5%|6,7%|91,90 €|308,40 €|3 908,40 €|"}
            Assert.Contains(row, quote)
        Next
        ' The paid-up-front cheque of 300,00 € and the remaining 3 300,00 € come from the CHQ mode
        ' chosen through Etape4.
        Assert.Contains("|Chèque de 300,00 €|3 300,00 €|", quote)

        Dim etape3 = Open(etape4.Link("etape3.aspx"))
        ' Choosing the last proposal regenerates the quote with the 20-month row, and the 12-month
        ' row's 280,80 € no longer appears.
        Dim last = Regex.Matches(etape3.Html, "name=""formule""[^>]*value=""([^""]*)""").Cast(Of Match).Last().Groups(1).Value
        etape4 = etape3.Submit(New Dictionary(Of String, String) From {{"formule", last}, {"ModRegAco", "CHQ"}})
        quote = PdfText(Download(etape4.Link("services/handlerMedia.ashx")).Content.ReadAsByteArrayAsync().Result)
        Assert.Contains("|20|4,9%|5,01%|135,60 €|112,00 €|3 712,00 €|", quote)
        Assert.DoesNotContain("280,80", quote)
    End Sub
End Class
