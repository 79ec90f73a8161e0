Imports DotNetNuke.Entities.Modules
Imports DotNetNuke.Services.Localization

''' <summary>
''' Base of the module's controls: strings from the control's resource file and script blocks.
''' </summary>
Public Class WNSPortalModuleBase
    Inherits PortalModuleBase

    Protected Function GetLocalizedString(ByVal key As String) As String
        Return Localization.GetString(key, LocalResourceFile)
    End Function

    Protected Function GetClientScriptBlock(ByVal script As String) As String
        Return "<script type=""text/javascript"">" & script & "</script>"
    End Function

End Class
