''' <summary>
''' The URL at which a feed is served, such as Feed.ashx.
''' </summary>
Public Interface IFeedBasicInfo
    Property FeedUrl() As String
End Interface
