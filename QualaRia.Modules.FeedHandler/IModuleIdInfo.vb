''' <summary>
''' A module id together with its portal and tab ids.
''' </summary>
Public Interface IModuleIdInfo
    Inherits IPortalIdInfo, ITabIdInfo
    Property ModuleId() As Integer
End Interface
