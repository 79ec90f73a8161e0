''' <summary>
''' A feed row: name, owning module, import URL and FeedModuleId.
''' </summary>
Public Interface IFeedInfo
    Inherits IFeedIdInfo, IFeedBasicInfo
    Property FeedName() As String
    Property FeedModuleId() As Integer
    Property FeedImportUrl() As String
    Property ModuleId() As Integer
End Interface
