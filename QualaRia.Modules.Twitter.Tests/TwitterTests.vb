' The tests share the module's settings on the started site, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class TwitterTests

    ''' <summary>
    ''' Base path of the module's .ashx endpoints.
    ''' </summary>
    Private Const Handlers As String = "/DesktopModules/WnsModules/Twitter/"
    ''' <summary>
    ''' Edit control of module 1 on tab 1.
    ''' </summary>
    Private Const Editor As String = "/Default.aspx?tabid=1&mid=1&ctl=Edit"

    ''' <summary>
    ''' Sends the settings as a GET query and returns the body as is: "true" when they were saved,
    ''' an error text otherwise.
    ''' </summary>
    Private Shared Function SaveSettings(ByVal query As String) As String
        Dim response As HttpResponseMessage = New HttpClient().GetAsync(Url & Handlers & "settings.ashx?" & query).Result
        Return response.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub ViewShowsTheMatchingTweetsOrTheMissingSettingsMessage()
        ' tst carries the search terms ("+" stands for a space), and the view then lists only the
        ' tweets that match them.
        Assert.Equal("true", SaveSettings("tmid=1&mid=1&jh=false&juihu=&juit=ui-lightness&sg=false&trr=60&tst=debian+mono"))
        Dim view As String = GetPage("/Default.aspx?tabid=1")
        Assert.Contains(">Mono runs ASP.NET pages on Debian</a>", view)
        ' A tweet that does not match the terms stays out of the view.
        Assert.DoesNotContain("MariaDB on one box", view)
        Assert.Contains("<a class=""ModuleAction"" href=""/Default.aspx?tabid=1&amp;mid=1&amp;ctl=Edit"">Edit settings</a>", view)

        ' An empty tst is still saved, and the view then shows the missing-settings message
        ' instead of tweets.
        Assert.Equal("true", SaveSettings("tmid=1&mid=1&jh=false&juihu=&juit=ui-lightness&sg=false&trr=60&tst="))
        Assert.Contains("Set the search terms in the module settings to show tweets.", GetPage("/Default.aspx?tabid=1"))
    End Sub

    <Fact>
    Public Sub SettingsHandlerAnswersTheErrorForAMissingValue()
        ' Unlike the empty tst above, leaving tst out entirely is refused with an error naming the
        ' parameter.
        Dim answer As String = SaveSettings("tmid=1&mid=1&jh=false&juihu=&juit=ui-lightness&sg=false&trr=60")
        Assert.Contains("tst parameter missing", answer)
    End Sub

    <Fact>
    Public Sub EditorSavesTheSettingsAndHistoryThenShowsTheView()
        ' The GUID makes the text unique for each run, so the history lookup below matches only
        ' this test's row.
        Dim text As String = "lake " & Guid.NewGuid().ToString("N")
        ' At module level (the global box checked), then at tab-module level: one history row.
        For Each checkbox As String() In {New String() {"dnn_ctr1$chkModuleSettings", "on"}, New String() {}}
            Dim fields As String() = {"dnn_ctr1$txtTwitterSearch", text, "dnn_ctr1$txtTwitterConsumerKey", "key"}
            ' The checkbox pair is appended on the first pass only, so the first save is at module
            ' level and the second at tab-module level.
            Dim saved As HttpResponseMessage = PostBack(Editor, "dnn_ctr1$cmdSave", fields.Concat(checkbox).ToArray())
            ' Saving redirects to the tab's view page.
            Assert.Equal("/Default.aspx?tabid=1", saved.Headers.Location.OriginalString)
        Next
        ' Substring(5) drops "lake " and searches by the GUID part. A JSON array with one entry
        ' proves that the two saves of the same text left a single history row.
        Assert.Equal("[""" & text & """]", GetPage(Handlers & "SearchHistory.ashx?ac=get&mid=1&uid=1&st=" & text.Substring(5)))
        Dim form As String = GetPage(Editor)
        Assert.Contains("value=""" & text & """ name=""dnn_ctr1$txtTwitterSearch""", form)
        Assert.Contains("value=""key"" name=""dnn_ctr1$txtTwitterConsumerKey""", form)

        ' Saves "lake" at tab-module level, replacing the GUID text, so the view shows the
        ' matching lake tweet.
        PostBack(Editor, "dnn_ctr1$cmdSave", "dnn_ctr1$txtTwitterSearch", "lake")
        Assert.Contains(">Winter walk by the lake</a>", GetPage("/Default.aspx?tabid=1"))
        ' Cancel redirects to the same view without saving.
        Assert.Equal("/Default.aspx?tabid=1", PostBack(Editor, "dnn_ctr1$cmdCancel").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub EditorValidatesTheSearchTextBeforeItPostsBack()
        ' The browser runs the validator on submit: an empty search text shows its message and posts nothing.
        Dim browser As New HttpClient()
        ' The browser user agent makes ASP.NET render the page for an uplevel browser, which
        ' includes the client validator script checked below.
        browser.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0 (X11; Linux x86_64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0 Safari/537.36")
        Dim form As String = browser.GetStringAsync(Url & Editor).Result
        Assert.Contains("if (!window.ValidatorOnSubmit()) return false;", form)
        Assert.Contains("dnn_ctr1_rfvTwitterSearch.controltovalidate = ""dnn_ctr1_txtTwitterSearch"";" & vbLf & "dnn_ctr1_rfvTwitterSearch.errormessage = ""Enter the search terms."";", form)
    End Sub

    <Fact>
    Public Sub SearchHistorySavesEachTextOnce()
        Dim text As String = Guid.NewGuid().ToString("N")
        ' The second value repeats the first. The third contains a quote, a space, a colon and a
        ' backslash, to check the JSON escaping.
        For Each saved As String In {text & "-a", text & "-a", text & "-""b"" c:\d"}
            Assert.Equal("true", GetPage(Handlers & "SearchHistory.ashx?ac=save&mid=1&uid=1&st=" & Uri.EscapeDataString(saved)))
        Next
        ' Two entries only, with the quotes written as \" and the backslash as \\.
        Assert.Equal("[""" & text & "-a"", """ & text & "-\""b\"" c:\\d""]", GetPage(Handlers & "SearchHistory.ashx?ac=get&mid=1&uid=1&st=" & text))
        ' Only the signed-in user (the stand-in's user 1) keeps a history through the handler.
        Dim other As HttpResponseMessage = New HttpClient().GetAsync(Url & Handlers & "SearchHistory.ashx?ac=save&mid=1&uid=7&st=" & text).Result
        ' A uid other than the signed-in user's is refused with 403 Forbidden.
        Assert.Equal(Net.HttpStatusCode.Forbidden, other.StatusCode)
    End Sub

    <Fact>
    Public Sub SearchAnswersEachMatchingTweetAsHtml()
        ' The uppercase terms still match the mixed-case titles. The "as" text ("wrote") sits
        ' between the author link and the tweet link, and the tweets come in the order the service
        ' returns them.
        Assert.Equal(
            "<div class=""tweet""><img src=""http://twitter.local/images/dbfan.png"" alt=""dbfan"" /><a href=""http://twitter.local/dbfan"">dbfan</a> wrote <a href=""http://twitter.local/dbfan/statuses/2"">MariaDB stored procedures for the ASP.NET site</a> <span class=""published"">2026-12-02 10:30</span></div>" &
            "<div class=""tweet""><img src=""http://twitter.local/images/sysop.png"" alt=""sysop"" /><a href=""http://twitter.local/sysop"">sysop</a> wrote <a href=""http://twitter.local/sysop/statuses/4"">Debian nginx and MariaDB on one box</a> <span class=""published"">2026-12-04 12:00</span></div>",
            GetPage(Handlers & "search.ashx?st=MARIADB&as=wrote"))
        ' Without the "as" parameter the handler answers 500.
        Assert.Equal(Net.HttpStatusCode.InternalServerError, New HttpClient().GetAsync(Url & Handlers & "search.ashx?st=mariadb").Result.StatusCode)
    End Sub

End Class
