''' <summary>
''' Contract for module settings: consumer key and secret, a refresh rate, whether global settings
''' apply, and whether jQuery and jQuery UI load from hosted URLs, plus the jQuery UI theme name.
''' </summary>
Public Interface ISettingInfo
    Property ConsumerKey() As String
    Property ConsumerSecret() As String
    Property jQueryHostUrl() As String
    Property jQueryUIHostUrl() As String
    Property RefreshRate() As Int32
    Property UseGlobalSettings() As Boolean
    Property jQueryHosted() As Boolean
    Property jQueryUIHosted() As Boolean
    Property jQueryUITheme() As String
End Interface
