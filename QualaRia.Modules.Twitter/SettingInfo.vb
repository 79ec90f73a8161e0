' Serializable holder for the Twitter module's settings: consumer key and secret, whether jQuery
' and jQuery UI are hosted and their host URLs, the jQuery UI theme, a refresh rate and a
' global-settings flag. It only stores and returns values and reads or writes no module settings
' itself. Every field starts at a DotNetNuke null value until a setter assigns it.
Imports System.Xml.Serialization
Imports DotNetNuke
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Services.Localization

<Serializable()> _
Public NotInheritable Class SettingInfo
    Implements ISettingInfo

#Region " Members "

    Private p_ConsumerKey As String = Null.NullString
    Private p_ConsumerSecret As String = Null.NullString
    ''' <summary>
    ''' Null.NullBoolean is False, so a new instance reports jQuery and jQuery UI as not hosted and
    ''' global settings as off.
    ''' </summary>
    Private p_jQueryHosted As Boolean = Null.NullBoolean
    Private p_jQueryUIHosted As Boolean = Null.NullBoolean
    Private p_jQueryHostUrl As String = Null.NullString
    Private p_jQueryUIHostUrl As String = Null.NullString
    Private p_jQueryUITheme As String = Null.NullString
    ''' <summary>
    ''' Starts at the null integer rather than a real rate, so an unset value can be told apart
    ''' using DotNetNuke's Null.IsNull.
    ''' </summary>
    Private p_RefreshRate As Integer = Null.NullInteger
    Private p_UseGlobalSettings As Boolean = Null.NullBoolean

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

#End Region

#Region " Properties "

    Public Property ConsumerKey() As String Implements ISettingInfo.ConsumerKey
        Get
            Return p_ConsumerKey
        End Get
        Set(ByVal Value As String)
            p_ConsumerKey = Value
        End Set
    End Property

    Public Property ConsumerSecret() As String Implements ISettingInfo.ConsumerSecret
        Get
            Return p_ConsumerSecret
        End Get
        Set(ByVal Value As String)
            p_ConsumerSecret = Value
        End Set
    End Property

    Public Property jQueryHosted() As Boolean Implements ISettingInfo.jQueryHosted
        Get
            Return p_jQueryHosted
        End Get
        Set(ByVal Value As Boolean)
            p_jQueryHosted = Value
        End Set
    End Property

    Public Property jQueryUIHosted() As Boolean Implements ISettingInfo.jQueryUIHosted
        Get
            Return p_jQueryUIHosted
        End Get
        Set(ByVal Value As Boolean)
            p_jQueryUIHosted = Value
        End Set
    End Property

    Public Property jQueryHostUrl() As String Implements ISettingInfo.jQueryHostUrl
        Get
            Return p_jQueryHostUrl
        End Get
        Set(ByVal Value As String)
            p_jQueryHostUrl = Value
        End Set
    End Property

    Public Property jQueryUIHostUrl() As String Implements ISettingInfo.jQueryUIHostUrl
        Get
            Return p_jQueryUIHostUrl
        End Get
        Set(ByVal Value As String)
            p_jQueryUIHostUrl = Value
        End Set
    End Property

    Public Property jQueryUITheme() As String Implements ISettingInfo.jQueryUITheme
        Get
            Return p_jQueryUITheme
        End Get
        Set(ByVal Value As String)
            p_jQueryUITheme = Value
        End Set
    End Property

    Public Property RefreshRate() As Integer Implements ISettingInfo.RefreshRate
        Get
            Return p_RefreshRate
        End Get
        Set(ByVal Value As Integer)
            p_RefreshRate = Value
        End Set
    End Property

    ''' <summary>
    ''' A plain flag with no logic attached; setting it does not change which of the other values
    ''' are returned.
    ''' </summary>
    Public Property UseGlobalSettings() As Boolean Implements ISettingInfo.UseGlobalSettings
        Get
            Return p_UseGlobalSettings
        End Get
        Set(ByVal Value As Boolean)
            p_UseGlobalSettings = Value
        End Set
    End Property

#End Region

End Class
