Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Localization

''' <summary>
''' Base of the module's controls: strings from the control's resource file, and the settings
''' under the keys that EditTwitterView and SettingsHandler write (tab-module over module level).
''' </summary>
Public Class WNSPortalModuleBase
    Inherits PortalModuleBase

    ''' <summary>
    ''' Looks the key up in the control's LocalResourceFile.
    ''' </summary>
    Protected Function GetLocalizedString(ByVal key As String) As String
        Return Localization.GetString(key, LocalResourceFile)
    End Function

    ''' <summary>
    ''' A missing key gives an empty string instead of Nothing, so none of the properties below
    ''' returns Nothing. The key names must match what EditTwitterView and SettingsHandler write.
    ''' </summary>
    Private Function GetSetting(ByVal key As String) As String
        Dim value As Object = Settings(key)
        Return If(value Is Nothing, Null.NullString, value.ToString)
    End Function

    ''' <summary>
    ''' Empty until a consumer key has been saved.
    ''' </summary>
    Protected ReadOnly Property TwitterConsumerKey() As String
        Get
            Return GetSetting("twitter.consumer.key")
        End Get
    End Property

    Protected ReadOnly Property TwitterConsumerSecret() As String
        Get
            Return GetSetting("twitter.consumer.secret")
        End Get
    End Property

    Protected ReadOnly Property TwitterSearchTerms() As String
        Get
            Return GetSetting("twitter.search.terms")
        End Get
    End Property

    Protected ReadOnly Property jQueryUIHosted() As Boolean
        Get
            ' Only "True", compared without regard to case, counts as true. A missing, empty or
            ' any other value gives False.
            Return String.Equals(GetSetting("jqueryui.hosted"), Boolean.TrueString, StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

    Protected ReadOnly Property jQueryUITheme() As String
        Get
            Return GetSetting("jqueryui.theme")
        End Get
    End Property

    Protected ReadOnly Property SettingsGlobal() As Boolean
        Get
            ' The same rule as jQueryUIHosted: only a stored "True" in any case gives True.
            Return String.Equals(GetSetting("settings.global"), Boolean.TrueString, StringComparison.OrdinalIgnoreCase)
        End Get
    End Property

End Class
