''' <summary>
''' Feed id shared by feeds and by the rules belonging to them.
''' </summary>
Public Interface IFeedIdInfo
    Property FeedId() As Integer
End Interface
