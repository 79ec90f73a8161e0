''' <summary>
''' Portal id, combined into IModuleIdInfo with the tab and module ids.
''' </summary>
Public Interface IPortalIdInfo
    Property PortalId() As Integer
End Interface
