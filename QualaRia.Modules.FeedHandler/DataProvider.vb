''' <summary>
''' The module's data access. Instance() creates the provider that web.config names, from the
''' provider's own assembly, which is loaded by name.
''' </summary>
Public MustInherit Class DataProvider

#Region " Shared Methods "

    ''' <summary>
    ''' Holds the provider created by the first Instance() call; later calls return the same object.
    ''' </summary>
    Private Shared p_Provider As DataProvider = Nothing

    Public Shared Function Instance() As DataProvider
        If p_Provider Is Nothing Then
            ' CType throws InvalidCastException unless the created object inherits DataProvider. A
            ' Nothing result is stored as Nothing, so the next call tries again.
            p_Provider = CType(DotNetNuke.Framework.Reflection.CreateObject("data", "QualaRia.Modules.FeedHandler", "QualaRia.Modules.FeedHandler.SqlDataProvider"), DataProvider)
        End If
        Return p_Provider
    End Function

#End Region

#Region " Abstract Methods "

    Public MustOverride Function AddFeed(ByVal ModuleId As Integer, ByVal FeedName As String, ByVal FeedModuleId As Integer, ByVal FeedImportURL As String, ByVal FeedUrl As String) As Integer
    Public MustOverride Function AddFeedRule(ByVal FeedId As Integer, ByVal RuleName As String, ByVal LookFor As String, ByVal ReplaceWith As String) As Integer
    Public MustOverride Sub DeleteFeed(ByVal FeedId As Integer)
    Public MustOverride Sub DeleteFeedRule(ByVal RuleId As Integer)
    ''' <summary>
    ''' The Get methods return readers that the info collections' Fill methods consume, as
    ''' FeedHandlerController does.
    ''' </summary>
    Public MustOverride Function GetFeed(ByVal FeedId As Integer) As IDataReader
    Public MustOverride Function GetFeedRule(ByVal RuleId As Integer) As IDataReader
    Public MustOverride Function GetFeedRules(ByVal FeedId As Integer) As IDataReader
    Public MustOverride Function GetFeeds(ByVal ModuleId As Integer) As IDataReader
    Public MustOverride Sub UpdateFeed(ByVal FeedId As Integer, ByVal ModuleId As Integer, ByVal FeedName As String, ByVal FeedModuleId As Integer, ByVal FeedImportURL As String, ByVal FeedUrl As String)
    Public MustOverride Sub UpdateFeedRule(ByVal RuleId As Integer, ByVal FeedId As Integer, ByVal RuleName As String, ByVal LookFor As String, ByVal ReplaceWith As String)
    ''' <summary>
    ''' GetDNNRssUrl builds the RSS.aspx URL from TabId and ModuleId of the first row this reader
    ''' yields, and returns an empty string when it yields none.
    ''' </summary>
    Public MustOverride Function GetModuleIds(ByVal ModuleId As Integer) As IDataReader

#End Region

End Class
