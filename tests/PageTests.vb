''' <summary>
''' The License Key Mismatch page as start.sh serves it: run these through "./start.sh dotnet test tests".
''' </summary>
Public Class PageTests

    Private Const PageUrl As String = "http://127.0.0.1:8080/error/licensekeymismatch.aspx"
    Private Shared ReadOnly Client As New HttpClient()

    ''' <summary>The style block that Common.ReturnCSSStyling builds from src/web.config.</summary>
    Private Shared Function ThemeCss() As String
        ' AppContext.BaseDirectory is the test build output, and climbing four folders from it
        ' must reach the folder that holds src, so moving the output depth breaks this path.
        Dim settings = XDocument.Load(IO.Path.Combine(AppContext.BaseDirectory, "../../../../src/web.config")).Root.Element("appSettings").Elements("add")
        ' Single throws when a key is absent or added twice, so the test fails rather than picking
        ' one of several values.
        Dim colour = Function(key As String) settings.Single(Function(a) a.@key = key).@value
        ' Only the two rules are built, without the style tags, so the result can be found as a
        ' substring of the served head.
        Return ".BaseColor { background-color: " & colour("BaseColor") & "; }" & vbCrLf &
            ".PageBackground { background-color: " & colour("PageBackground") & "; }"
    End Function

    Private Shared Function Head(page As String) As String
        ' With no closing head tag IndexOf gives -1 and Substring throws, failing the calling
        ' test.
        Return page.Substring(0, page.IndexOf("</head>"))
    End Function

    Private Shared Function PostBack(viewState As String) As HttpResponseMessage
        ' Empty event target and argument make a bare postback that raises no control event and
        ' carries only the view state.
        Return Client.PostAsync(PageUrl, New FormUrlEncodedContent(New Dictionary(Of String, String) From {
            {"__VIEWSTATE", viewState}, {"__EVENTTARGET", ""}, {"__EVENTARGUMENT", ""}})).Result
    End Function

    Private Shared Function ViewStateOf(page As String) As String
        ' The captured attribute is HTML-decoded so the posted value matches what a browser would
        ' send back.
        Return WebUtility.HtmlDecode(Regex.Match(page, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value)
    End Function

    <Fact>
    Public Sub FirstGetServesWholePageWithThemeCssBeforeInlineStyle()
        Dim response = Client.GetAsync(PageUrl).Result
        Dim page = response.Content.ReadAsStringAsync().Result

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("&nbsp;License Key Mismatch</div>", page)
        Dim pageHead = Head(page)
        ' The theme rules must fall after the stylesheet link and before the inline html, body,
        ' form rule; missing theme rules give -1, which is below the range.
        Assert.InRange(pageHead.IndexOf(ThemeCss()), pageHead.IndexOf("stylesheet-8000.css"), pageHead.IndexOf("html, body, form"))
        Assert.Contains("PageRequestManager._initialize('RadScriptManager1'", page)
        Assert.Contains("._updateControls([], [], [], 3600);", page)
    End Sub

    <Fact>
    Public Sub EveryFileThePageLoadsAnswers()
        Dim page = Client.GetStringAsync(PageUrl).Result
        Dim links = Regex.Matches(page, "<(?:img|link|script)[^>]*? (?:src|href)=""([^""]+)""")

        ' Pinned at seven, so adding or dropping any img, link or script reference means changing
        ' this count.
        Assert.Equal(7, links.Count)
        For Each link As Match In links
            ' Each address is resolved against the page URL so relative paths work, and decoded so
            ' entities such as &amp; become real characters.
            Dim address = New Uri(New Uri(PageUrl), WebUtility.HtmlDecode(link.Groups(1).Value))
            Assert.True(Client.GetAsync(address).Result.IsSuccessStatusCode, address.ToString())
        Next
    End Sub

    <Fact>
    Public Sub PostBackKeepsThemeCssThroughViewState()
        Dim response = PostBack(ViewStateOf(Client.GetStringAsync(PageUrl).Result))

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains(ThemeCss(), Head(response.Content.ReadAsStringAsync().Result))
    End Sub

    <Fact>
    Public Sub PostBackWithAlteredViewStateIsRefused()
        Dim viewState = ViewStateOf(Client.GetStringAsync(PageUrl).Result)
        ' Swapping the eleventh character between A and B keeps the length and letters valid while
        ' changing the content, and the server must refuse it.
        Dim altered = viewState.Substring(0, 10) & If(viewState(10) = "A"c, "B", "A") & viewState.Substring(11)

        Assert.NotEqual(HttpStatusCode.OK, PostBack(altered).StatusCode)
    End Sub

End Class
