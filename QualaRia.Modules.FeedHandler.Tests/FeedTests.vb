Imports Microsoft.ApplicationBlocks.Data

Public Class FeedTests

    ''' <summary>
    ''' Adds the feed to module 2 with the name "Test feed" and the feed URL Feed.ashx, and returns
    ''' the scalar result as the new feed's id. The tests pass either -1 with an import URL or a
    ''' module id with an empty import URL.
    ''' </summary>
    Friend Shared Function AddFeed(ByVal FeedModuleId As Integer, ByVal FeedImportUrl As String) As Integer
        Return CInt(SqlHelper.ExecuteScalar(Db, "wns_xfh_AddFeed", 2, "Test feed", FeedModuleId, FeedImportUrl, "Feed.ashx"))
    End Function

    ''' <summary>
    ''' Reads the rules straight from the stored procedure, so the tests see what the pages wrote.
    ''' </summary>
    Friend Shared Function GetFeedRules(ByVal FeedId As Integer) As FeedRuleInfoCollection
        Dim rules As New FeedRuleInfoCollection
        rules.Fill(SqlHelper.ExecuteReader(Db, "wns_xfh_GetFeedRules", FeedId))
        Return rules
    End Function

    ''' <summary>
    ''' The query is appended as is, e.g. "fid=5&amp;mid=2"; an empty query sends no parameters at
    ''' all.
    ''' </summary>
    Private Shared Function Feed(ByVal query As String) As String
        Return GetPage("/DesktopModules/WnsModules/FeedHandler/Feed.ashx?" & query)
    End Function

    <Fact>
    Public Sub FeedServesTheImportedXmlWithItsRulesApplied()
        Dim feedId As Integer = AddFeed(-1, Url & "/RSS.aspx?TabId=1&ModuleId=1")
        ' The rule replaces the whole channel title element; the scalar result is ignored.
        SqlHelper.ExecuteScalar(Db, "wns_xfh_AddFeedRule", feedId, "Rename", "<title>FeedHandler</title>", "<title>Feeds</title>")
        Dim xml As String = Feed("fid=" & feedId & "&mid=2")
        Assert.StartsWith("<?xml", xml)
        Assert.Contains("<title>Feeds</title>", xml)
        ' Item titles that the rule does not match pass through unchanged.
        Assert.Contains("<title>Twitter</title>", xml)
        Assert.DoesNotContain("<title>FeedHandler</title>", xml)
    End Sub

    <Fact>
    Public Sub FeedWithoutImportUrlServesTheHostRssOfTheModule()
        ' With an empty import URL the handler reads the host's RSS of FeedModuleId 1, whose title
        ' is "Tab 1, module 1".
        Dim feedId As Integer = AddFeed(1, "")
        SqlHelper.ExecuteScalar(Db, "wns_xfh_AddFeedRule", feedId, "Rename", "Twitter", "Tweets")
        Dim xml As String = Feed("fid=" & feedId & "&mid=1")
        Assert.Contains("<title>Tab 1, module 1</title>", xml)
        Assert.Contains("<title>Tweets</title>", xml)
    End Sub

    <Fact>
    Public Sub FeedAnswersErrorDocuments()
        ' An empty query gives the missing-parameters error, an unknown fid gives the invalid-id
        ' error, and an import URL that cannot be fetched gives the not-found error.
        Assert.Contains("<errorText><![CDATA[There were missing parameters in your request.]]>", Feed(""))
        Assert.Contains("<errorText><![CDATA[Your xml feed id is invalid.]]>", Feed("fid=999999&mid=2"))
        Dim feedId As Integer = AddFeed(-1, Url & "/no-such-feed.xml")
        Assert.Contains("<errorText><![CDATA[There was not a xml feed found associated with your request.]]>", Feed("fid=" & feedId & "&mid=2"))
    End Sub

    <Fact>
    Public Sub ApplyFeedRulesAppliesEachRuleInTurn()
        Dim rules As New FeedRuleInfoCollection From {
            New FeedRuleInfo With {.LookFor = "a", .ReplaceWith = "b"},
            New FeedRuleInfo With {.LookFor = "b", .ReplaceWith = "c"},
            New FeedRuleInfo With {.LookFor = "x", .ReplaceWith = ""}}
        ' "<a>abxy</a>" becomes "<b>bbxy</b>" after a→b, then "<c>ccxy</c>" after b→c, then
        ' "<c>ccy</c>" after x→"". Each rule sees the output of the rule before it.
        Assert.Equal("<c>ccy</c>", FeedHandlerController.ApplyFeedRules("<a>abxy</a>", rules))
    End Sub

    <Fact>
    Public Sub FillKeepsAFeedWithoutFeedModuleIdAndTheFeedsAfterIt()
        Dim table As New Data.DataTable()
        For Each column As String In {"feed_id", "feed_name", "module_id", "feed_module_id", "feed_import_url", "feed_url"}
            table.Columns.Add(column)
        Next
        ' The DBNull feed_module_id must not stop Fill: it is read as -1, and the row after it is
        ' still read.
        table.Rows.Add(1, "Imported", 2, DBNull.Value, "http://localhost/feed.xml", "Feed.ashx")
        table.Rows.Add(2, "Module", 2, 1, "", "Feed.ashx")
        Dim feeds As New FeedInfoCollection
        feeds.Fill(table.CreateDataReader())
        Assert.Equal(2, feeds.Count)
        Assert.Equal({-1, 1}, {feeds(0).FeedModuleId, feeds(1).FeedModuleId})
    End Sub

End Class
