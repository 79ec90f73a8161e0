''' <summary>
''' Drives the feed module's EditRule control over HTTP and checks the database through the
''' FeedTests helpers. Editor builds the control's URL for a feed, and optionally for one rule.
''' PostBack is given the submitting control followed by field name and value pairs. The tests cover
''' three things: saving, updating and deleting a rule; the not-found and validator messages; and
''' the Test link, whose script either opens FeedRuleTest or alerts. Each test adds its own feed, so
''' rule lookups see only that feed's rules.
''' </summary>
Public Class EditRuleTests

    ''' <summary>
    ''' With ruleId Nothing the URL opens an empty editor for a new rule. With an id, e.g. Editor(5,
    ''' "7"), the URL ends in "&amp;FeedId=5&amp;RuleId=7" and the editor loads that rule.
    ''' </summary>
    Private Shared Function Editor(ByVal feedId As Integer, Optional ByVal ruleId As String = Nothing) As String
        Return "/Default.aspx?tabid=1&mid=2&ctl=EditRule&FeedId=" & feedId & If(ruleId Is Nothing, "", "&RuleId=" & ruleId)
    End Function

    <Fact>
    Public Sub EditorSavesUpdatesAndDeletesARule()
        Dim feedId As Integer = FeedTests.AddFeed(-1, Url & "/RSS.aspx?TabId=1&ModuleId=1")
        Dim saved As HttpResponseMessage = PostBack(Editor(feedId), "dnn_ctr2$lnkSubmit", "dnn_ctr2$txtRuleName", "Rename", "dnn_ctr2$txtLookFor", "old", "dnn_ctr2$txtReplaceWith", "new")
        Assert.Equal(Net.HttpStatusCode.Found, saved.StatusCode)
        ' A successful save answers 302 Found and redirects to the EditRules list of the same
        ' feed.
        Assert.EndsWith("/Default.aspx?tabid=1&mid=2&ctl=EditRules&FeedId=" & feedId, saved.Headers.Location.OriginalString)
        ' Assert.Single also proves that the save added exactly one rule.
        Dim rule As FeedRuleInfo = Assert.Single(FeedTests.GetFeedRules(feedId))
        Assert.Equal({"Rename", "old", "new"}, {rule.RuleName, rule.LookFor, rule.ReplaceWith})

        ' The page is kept for the confirm-script check further down.
        Dim page As String = GetPage(Editor(feedId, rule.RuleId.ToString()))
        Assert.Contains("value=""old"" name=""dnn_ctr2$txtLookFor""", page)
        ' Only ReplaceWith is posted. The feed still holding a single rule afterwards shows that a
        ' post carrying a RuleId updates the rule rather than adding one.
        PostBack(Editor(feedId, rule.RuleId.ToString()), "dnn_ctr2$lnkSubmit", "dnn_ctr2$txtReplaceWith", "newer")
        Assert.Equal("newer", Assert.Single(FeedTests.GetFeedRules(feedId)).ReplaceWith)

        ' The confirm runs only in a browser; the server-side post below deletes without it.
        Assert.Contains("return confirm(", page)
        Assert.Equal(Net.HttpStatusCode.Found, PostBack(Editor(feedId, rule.RuleId.ToString()), "dnn_ctr2$lnkDelete").StatusCode)
        Assert.Empty(FeedTests.GetFeedRules(feedId))
    End Sub

    <Fact>
    Public Sub EditorShowsNotFoundAndValidatorMessages()
        Dim feedId As Integer = FeedTests.AddFeed(-1, "")
        ' 999999 serves as a rule id that no row has.
        Assert.Contains("The rule was not found.", GetPage(Editor(feedId, "999999")))
        ' LookFor is posted empty, so the server-side validator fails and nothing is saved.
        Dim page As String = PostBack(Editor(feedId), "dnn_ctr2$lnkSubmit", "dnn_ctr2$txtRuleName", "Rename", "dnn_ctr2$txtLookFor", "").Content.ReadAsStringAsync().Result
        Assert.Contains("Look for is required.", page)
        Assert.Empty(FeedTests.GetFeedRules(feedId))
    End Sub

    <Fact>
    Public Sub TestLinkOpensTheRuleTestOrAlerts()
        ' No import URL with FeedModuleId 1, so the Test link falls back to the host's RSS.aspx
        ' for module 1.
        Dim feedId As Integer = FeedTests.AddFeed(1, "")
        Dim page As String = PostBack(Editor(feedId), "dnn_ctr2$lnkTestRule", "dnn_ctr2$txtLookFor", "Twitter", "dnn_ctr2$txtReplaceWith", "Tweets").Content.ReadAsStringAsync().Result
        Dim rss As String = Web.HttpUtility.UrlEncode(Url & "/RSS.aspx?TabId=1&ModuleId=1")
        ' Only FeedUrl needs encoding; the LookFor and ReplaceWith values here contain no reserved
        ' characters.
        Dim testUrl As String = "/DesktopModules/WnsModules/FeedHandler/FeedRuleTest.aspx?FeedUrl=" & rss & "&LookFor=Twitter&ReplaceWith=Tweets"
        Assert.Contains("<script type=""text/javascript"">window.open('" & testUrl & "'", page)
        Assert.Contains("onclick=""runWnsXfhRuleTest();""", page)
        ' Line endings are normalised so the check holds whether the script was written with CRLF
        ' or LF.
        Assert.Contains("function runWnsXfhRuleTest() {" & vbLf & "    document.getElementById('dnn_ctr2_lblTest').innerHTML = 'Testing the rule...';", page.Replace(vbCrLf, vbLf))
        Dim shown As String = GetPage(testUrl)
        ' (?s) lets "." span lines. The test page shows the fetched XML HTML-encoded, before the
        ' rule and after it.
        Assert.Matches("(?s)Before.*&lt;title&gt;Twitter&lt;/title&gt;.*After.*&lt;title&gt;Tweets&lt;/title&gt;", shown)

        ' ReplaceWith is missing, so the page alerts instead of opening the test window.
        page = PostBack(Editor(feedId), "dnn_ctr2$lnkTestRule", "dnn_ctr2$txtLookFor", "Twitter").Content.ReadAsStringAsync().Result
        Assert.Contains("<script type=""text/javascript"">alert('Fill in Look for and Replace with to test the rule.');</script>", page)
    End Sub

End Class
