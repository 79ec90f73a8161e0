Imports System.Net
Imports System.Web
Imports DotNetNuke.Common.Utilities

''' <summary>
''' Reads and writes feeds and rules through the DataProvider, fetches feeds and applies rules.
''' </summary>
Public NotInheritable Class FeedHandlerController

#Region " Feeds and Rules "

    ''' <summary>The feed, or Nothing where there is none.</summary>
    Public Shared Function GetFeed(ByVal FeedId As Integer) As FeedInfo
        Dim feeds As New FeedInfoCollection
        feeds.Fill(DataProvider.Instance().GetFeed(FeedId))
        Return If(feeds.Count > 0, feeds(0), Nothing)
    End Function

    ''' <summary>The rule, or Nothing where there is none.</summary>
    Public Shared Function GetFeedRule(ByVal RuleId As Integer) As FeedRuleInfo
        Dim rules As New FeedRuleInfoCollection
        rules.Fill(DataProvider.Instance().GetFeedRule(RuleId))
        Return If(rules.Count > 0, rules(0), Nothing)
    End Function

    Public Shared Function GetFeedRules(ByVal FeedId As Integer) As FeedRuleInfoCollection
        Dim rules As New FeedRuleInfoCollection
        rules.Fill(DataProvider.Instance().GetFeedRules(FeedId))
        Return rules
    End Function

    Public Shared Function AddFeedRule(ByVal FeedId As Integer, ByVal RuleName As String, ByVal LookFor As String, ByVal ReplaceWith As String) As Integer
        Return DataProvider.Instance().AddFeedRule(FeedId, RuleName, LookFor, ReplaceWith)
    End Function

    Public Shared Sub UpdateFeedRule(ByVal RuleId As Integer, ByVal FeedId As Integer, ByVal RuleName As String, ByVal LookFor As String, ByVal ReplaceWith As String)
        DataProvider.Instance().UpdateFeedRule(RuleId, FeedId, RuleName, LookFor, ReplaceWith)
    End Sub

    Public Shared Sub DeleteFeedRule(ByVal RuleId As Integer)
        DataProvider.Instance().DeleteFeedRule(RuleId)
    End Sub

    ''' <summary>Each rule in turn replaces its LookFor text with its ReplaceWith text.</summary>
    Public Shared Function ApplyFeedRules(ByVal xml As String, ByVal rules As FeedRuleInfoCollection) As String
        For Each rule As FeedRuleInfo In rules
            If Not String.IsNullOrEmpty(rule.LookFor) Then xml = xml.Replace(rule.LookFor, rule.ReplaceWith)
        Next
        Return xml
    End Function

#End Region

#Region " Import "

    ''' <summary>Downloads the document. A WebException, a timeout among them, reaches the caller.</summary>
    Public Shared Function ImportXmlFeed(ByVal url As String) As String
        Using client As New WebClient With {.Encoding = Text.Encoding.UTF8}
            Return client.DownloadString(url)
        End Using
    End Function

    ''' <summary>The host's RSS of the module.</summary>
    Public Shared Function ImportXmlFeed(ByVal ModuleId As Integer) As String
        Return ImportXmlFeed(GetDNNRssUrl(ModuleId))
    End Function

    ''' <summary>The URL of the host's RSS.aspx for the module and its tab, on the site that serves the request.</summary>
    Public Shared Function GetDNNRssUrl(ByVal ModuleId As Integer) As String
        Dim ids As New ModuleIdInfoCollection
        ids.Fill(DataProvider.Instance().GetModuleIds(ModuleId))
        If ids.Count = 0 Then Return Null.NullString
        Dim request As HttpRequest = HttpContext.Current.Request
        Return String.Format("{0}{1}/RSS.aspx?TabId={2}&ModuleId={3}", request.Url.GetLeftPart(UriPartial.Authority), request.ApplicationPath.TrimEnd("/"c), ids(0).TabId, ids(0).ModuleId)
    End Function

#End Region

End Class
