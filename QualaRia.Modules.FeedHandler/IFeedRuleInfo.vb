''' <summary>
''' One rule of a feed: LookFor text is replaced by ReplaceWith.
''' </summary>
Public Interface IFeedRuleInfo
    Inherits IFeedIdInfo
    Property RuleId() As Integer
    Property LookFor() As String
    Property ReplaceWith() As String
End Interface
