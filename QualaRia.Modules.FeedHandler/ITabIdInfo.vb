''' <summary>
''' Tab id, combined into IModuleIdInfo with the portal and module ids.
''' </summary>
Public Interface ITabIdInfo
    Property TabId() As Integer
End Interface
