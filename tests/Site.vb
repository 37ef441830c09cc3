Imports System.IO
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web
Imports Mono.Data.Sqlite

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Drives the site that ./run test started, as a browser would, and reads its
''' database and mail folder.</summary>
Public Module Site
    Public Const Root As String = "http://127.0.0.1:8080/"
    Public ReadOnly MailFolder As String = "/tmp/DrataVikProspect/mails"
    ''' <summary>
    ''' The project root is two folders above the test binaries. The database and sample SQL are
    ''' found from there.
    ''' </summary>
    Private ReadOnly ProjectRoot As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", ".."))
    Private ReadOnly Database As String = Path.Combine(ProjectRoot, "src", "App_Data", "prospect.db")
    ''' <summary>
    ''' One shared client serves every request. HttpClient follows redirects by default, so a post's
    ''' response is the page it redirects to.
    ''' </summary>
    Private ReadOnly Client As New HttpClient With {.Timeout = TimeSpan.FromMinutes(3)}

    ''' <summary>The README's links to step 1 of requests 101 to 103, and 101 read-only.</summary>
    Public ReadOnly Links As New Dictionary(Of String, String) From {
        {"101", "etape1.aspx?v=E5UwuFAYYfHo-93I8_dzlOoz4B6ngRUwySYubMUO0pmJMSgqen8JwRf3TbXVFiJ5"},
        {"102", "etape1.aspx?v=3DGwqVP1_s7sF4VJr3i8a7ASIprZPin-BghRxXt_-GEpobJ-MeTKR03Njn4Np6TS"},
        {"103", "etape1.aspx?v=wfcJshL7gYF7eaWgl9hUzVfL8V9lV0_pgf86tx4-uYW6kwyrDwts9lCuoOvpJkER"},
        {"101 mode=1", "etape1.aspx?v=nqyR-hiXHqdC-UHs9hNNMJfhEdlalcAip2p3cB0_Mou4hMn3n3_rL1jtTICTOxaH"}}

    ''' <summary>Puts the sample data back and empties the mail folder.</summary>
    Public Sub Reset()
        ' The listed tables are emptied, and the sample script refills them in the same batch.
        Dim tables = {"Ecole", "Pay", "Dip", "SitPro", "SitInd", "ModReg", "JouEch", "ParGen", "ModEma", "TelCon", "ProEle",
                      "ProConEns", "ProConEnsFmt", "ProUniFmt", "ProConEnsForFin", "ProFin", "ProEleEma"}
        Execute(String.Concat(tables.Select(Function(t) "DELETE FROM " & t & ";")) & File.ReadAllText(Path.Combine(ProjectRoot, "stubs", "db", "sample.sql")))
        If Directory.Exists(MailFolder) Then
            ' Removing the written .eml files lets each test count only its own mails.
            For Each sent In Directory.GetFiles(MailFolder) : File.Delete(sent) : Next
        End If
    End Sub

    Public Sub Execute(sql As String)
        ' Each call opens its own connection on the site's SQLite file, so the tests read what the
        ' site committed.
        Using cn As New SqliteConnection("Data Source=" & Database), cmd As New SqliteCommand(sql, cn)
            cn.Open() : cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Scalar(sql As String) As String
        Using cn As New SqliteConnection("Data Source=" & Database), cmd As New SqliteCommand(sql, cn)
            ' Convert.ToString turns DBNull into "", so a NULL column compares equal to "".
            cn.Open() : Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Without a mail folder there are no mails yet, so an empty array is returned.
    ''' </summary>
    Public Function SentMails() As String()
        If Not Directory.Exists(MailFolder) Then Return New String() {}
        ' The headers, then the body decoded from its Base64 transfer encoding.
        Return Directory.GetFiles(MailFolder, "*.eml").Select(Function(f) Regex.Split(File.ReadAllText(f), "\r?\n\r?\n", RegexOptions.None)).Select(
            Function(p) p(0) & vbLf & Text.Encoding.UTF8.GetString(Convert.FromBase64String(p(1)))).ToArray()
    End Function

    Public Function Open(url As String) As Page
        ' The url is resolved against Root, and .Result blocks until the response is read.
        Return New Page(Client.GetAsync(New Uri(New Uri(Root), url)).Result)
    End Function

    Public Function Download(url As String) As HttpResponseMessage
        ' Links taken from HTML may hold "&amp;", so the url is HTML-decoded before the request.
        Return Client.GetAsync(New Uri(New Uri(Root), HttpUtility.HtmlDecode(url))).Result
    End Function

    ''' <summary>Opens a request's step 1 and submits each step unchanged up to the given one.</summary>
    Public Function GoToStep(request As String, etape As Integer) As Page
        Dim page = Open(Links(request))
        For i = 2 To etape
            ' Each step is submitted with its fields as rendered. The assertion stops the walk as
            ' soon as a step refuses the post.
            page = page.Submit()
            Assert.Contains("etape" & i & ".aspx", page.Url)
        Next
        Return page
    End Function

    Public Class Page
        Public ReadOnly Url As String
        Public ReadOnly Html As String

        Public Sub New(response As HttpResponseMessage)
            ' RequestMessage is the last request after redirects, so Url is the page actually
            ' shown.
            Url = response.RequestMessage.RequestUri.ToString()
            Html = response.Content.ReadAsStringAsync().Result
        End Sub

        ''' <summary>The form's fields as a browser would post them: no disabled field, checked
        ''' boxes and radios only, the selected option of each list.</summary>
        Public Function Fields() As Dictionary(Of String, String)
            Dim result As New Dictionary(Of String, String)
            For Each tag As Match In Regex.Matches(Html, "<input[^>]*>")
                Dim a = Attributes(tag.Value)
                ' Inputs without a name, disabled inputs and file inputs are not posted. Submit
                ' adds file parts separately.
                If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") OrElse a.ContainsKey("type") AndAlso a("type") = "file" Then Continue For
                If a.ContainsKey("type") AndAlso {"checkbox", "radio"}.Contains(a("type")) AndAlso Not a.ContainsKey("checked") Then Continue For
                ' A checked checkbox without a value posts "on", as browsers do.
                result(a("name")) = If(a.ContainsKey("value"), a("value"), If(a("type") = "checkbox", "on", ""))
            Next
            For Each list As Match In Regex.Matches(Html, "<select([^>]*)>(.*?)</select>", RegexOptions.Singleline)
                Dim a = Attributes(list.Groups(1).Value)
                Dim options = Regex.Matches(list.Groups(2).Value, "<option[^>]*>").Cast(Of Match).Select(Function(o) Attributes(o.Value)).ToList()
                If a.ContainsKey("disabled") OrElse options.Count = 0 Then Continue For
                ' The selected option wins; otherwise the first option is posted.
                result(a("name")) = If(options.FirstOrDefault(Function(o) o.ContainsKey("selected")), options(0))("value")
            Next
            Return result
        End Function

        ''' <summary>The value posted under the field whose name ends with "$" + id.</summary>
        Public Function Field(id As String) As String
            ' This returns Nothing when no posted name ends in "$" plus the id.
            Return Fields().FirstOrDefault(Function(f) f.Key.EndsWith("$" & id)).Value
        End Function

        ''' <summary>Posts the form with changes (by control id, or a full name; Nothing removes
        ''' the field) and files (by control id: name and bytes), following the redirect.</summary>
        Public Function Submit(Optional changes As Dictionary(Of String, String) = Nothing,
                               Optional files As Dictionary(Of String, Tuple(Of String, Byte())) = Nothing) As Page
            Dim values = Fields()
            Dim action = HttpUtility.HtmlDecode(Regex.Match(Html, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
            For Each change In If(changes, New Dictionary(Of String, String))
                ' A key becomes the first rendered name ending in "$" plus the key. If none
                ' matches, the key is used as given, which lets a full name or a new field be
                ' posted.
                Dim key = If(Regex.Matches(Html, "name=""([^""]*\$" & Regex.Escape(change.Key) & ")""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).FirstOrDefault(), change.Key)
                If change.Value Is Nothing Then values.Remove(key) Else values(key) = change.Value
            Next
            Dim content As HttpContent
            If Html.Contains("multipart/form-data") Then
                Dim multipart As New MultipartFormDataContent
                For Each value In values : multipart.Add(New StringContent(value.Value), value.Key) : Next
                For Each input As Match In Regex.Matches(Html, "<input[^>]*type=""file""[^>]*>")
                    Dim name = Attributes(input.Value)("name")
                    Dim file As Tuple(Of String, Byte()) = Nothing
                    ' Files are keyed by the part of the name after the last "$". A slot without a
                    ' file gets an empty part.
                    If files Is Nothing OrElse Not files.TryGetValue(name.Substring(name.LastIndexOf("$"c) + 1), file) Then file = Tuple.Create("", New Byte() {})
                    Dim part As New ByteArrayContent(file.Item2)
                    ' An empty slot is typed as "x.bin", which MimeMapping maps to
                    ' application/octet-stream.
                    part.Headers.ContentType = New Headers.MediaTypeHeaderValue(MimeMapping.GetMimeMapping(If(file.Item1 = "", "x.bin", file.Item1)))
                    ' An unselected slot is posted with an empty quoted file name.
                    multipart.Add(part, name, If(file.Item1 = "", """""", file.Item1))
                Next
                content = multipart
            Else
                content = New FormUrlEncodedContent(values)
            End If
            ' The action is resolved against the current page's URL, so a relative action posts
            ' back to the same folder.
            Return New Page(Client.PostAsync(New Uri(New Uri(Url), action), content).Result)
        End Function

        ''' <summary>The href of the first link to the given page.</summary>
        Public Function Link(pageName As String) As String
            ' The optional "../" prefix is dropped so Open can resolve the link against Root. The
            ' result is "" when the page has no such link.
            Return HttpUtility.HtmlDecode(Regex.Match(Html, "href=""(\.\./[^""]*)?(" & Regex.Escape(pageName) & "\?v=[^""]+)""").Groups(2).Value)
        End Function
    End Class

    Private Function Attributes(tag As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        ' Attribute names are lowercased, and values are HTML-decoded. Attributes without a value,
        ' such as disabled or checked, map to "", so ContainsKey detects them.
        For Each a As Match In Regex.Matches(tag, "([\w-]+)(?:=""([^""]*)"")?")
            If a.Index > 0 Then result(a.Groups(1).Value.ToLowerInvariant) = HttpUtility.HtmlDecode(a.Groups(2).Value)
        Next
        Return result
    End Function
End Module
