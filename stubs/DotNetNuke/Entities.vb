' Stand-in for the DotNetNuke host program (no registry serves it): the module base class, the
' module settings (kept in memory for the life of the site), actions, and the signed-in user.
Imports DotNetNuke.Entities.Modules.Actions
Imports DotNetNuke.Entities.Portals
Imports DotNetNuke.Entities.Users

Namespace Entities.Users
    ''' <summary>The stand-in's one signed-in user, the portal administrator (no sign-in service).</summary>
    Public Class UserInfo
        Public Property UserID As Integer = 1
        Public Property IsSuperUser As Boolean = False

        Public Function IsInRole(ByVal role As String) As Boolean
            ' Only the name "Administrators" gives True, as this user belongs to no other role,
            ' unlike DotNetNuke, which checks the roles the user actually holds.
            Return role = New PortalSettings().AdministratorRoleName
        End Function
    End Class

    Public Class UserController
        ''' <summary>The signed-in user of the request: the stand-in's one user.</summary>
        Public Shared Function GetCurrentUserInfo() As UserInfo
            ' Each call builds a new user with UserID 1 who counts as an administrator, unlike
            ' DotNetNuke, which returns the request's signed-in user, or an anonymous user with
            ' UserID -1 when nobody is signed in.
            Return New UserInfo()
        End Function
    End Class
End Namespace

Namespace Entities.Portals
    Public Class PortalSettings
        Public ReadOnly Property AdministratorRoleName As String = "Administrators"
    End Class
End Namespace

Namespace Entities.Modules
    Public Interface IHydratable
        Property KeyID As Integer
        Sub Fill(ByVal dr As System.Data.IDataReader)
    End Interface

    Public Interface IActionable
        ReadOnly Property ModuleActions As ModuleActionCollection
    End Interface

    Public Class ModuleController
        Private Shared ReadOnly ModuleSettings As New Dictionary(Of Integer, Hashtable)
        Private Shared ReadOnly TabModuleSettings As New Dictionary(Of Integer, Hashtable)

        Private Shared Function Table(ByVal store As Dictionary(Of Integer, Hashtable), ByVal id As Integer) As Hashtable
            SyncLock store
                If Not store.ContainsKey(id) Then store(id) = Hashtable.Synchronized(New Hashtable())
                Return store(id)
            End SyncLock
        End Function

        Public Function GetModuleSettings(ByVal ModuleId As Integer) As Hashtable
            Return New Hashtable(Table(ModuleSettings, ModuleId))
        End Function

        Public Function GetTabModuleSettings(ByVal TabModuleId As Integer) As Hashtable
            Return New Hashtable(Table(TabModuleSettings, TabModuleId))
        End Function

        Public Sub UpdateModuleSetting(ByVal ModuleId As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            Table(ModuleSettings, ModuleId)(SettingName) = SettingValue
        End Sub

        Public Sub UpdateTabModuleSetting(ByVal TabModuleId As Integer, ByVal SettingName As String, ByVal SettingValue As String)
            Table(TabModuleSettings, TabModuleId)(SettingName) = SettingValue
        End Sub

        Public Sub DeleteModuleSetting(ByVal ModuleId As Integer, ByVal SettingName As String)
            Table(ModuleSettings, ModuleId).Remove(SettingName)
        End Sub

        Public Sub DeleteTabModuleSetting(ByVal TabModuleId As Integer, ByVal SettingName As String)
            Table(TabModuleSettings, TabModuleId).Remove(SettingName)
        End Sub

        ''' <summary>The stand-in caches no module output, so there is nothing to refresh.</summary>
        Public Shared Sub SynchronizeModule(ByVal ModuleId As Integer)
        End Sub
    End Class

    ''' <summary>A module's control; the host page sets its ids.</summary>
    Public Class PortalModuleBase
        Inherits UserControl

        Private p_NextActionId As Integer = 0

        Public Property ModuleId As Integer
        Public Property TabId As Integer
        Public Property TabModuleId As Integer
        Public Property PortalId As Integer

        Public ReadOnly Property UserInfo As UserInfo = UserController.GetCurrentUserInfo()
        Public ReadOnly Property PortalSettings As PortalSettings = New PortalSettings()

        Public ReadOnly Property UserId As Integer
            Get
                Return UserInfo.UserID
            End Get
        End Property

        ''' <summary>Module settings overlaid by tab-module settings.</summary>
        Public ReadOnly Property Settings As Hashtable
            Get
                Dim ctl As New ModuleController()
                Dim result As Hashtable = ctl.GetModuleSettings(ModuleId)
                For Each entry As DictionaryEntry In ctl.GetTabModuleSettings(TabModuleId)
                    result(entry.Key) = entry.Value
                Next
                Return result
            End Get
        End Property

        Public ReadOnly Property ControlPath As String
            Get
                Return TemplateSourceDirectory & "/"
            End Get
        End Property

        Public ReadOnly Property ModulePath As String
            Get
                Return ControlPath
            End Get
        End Property

        Public ReadOnly Property LocalResourceFile As String
            Get
                Return ControlPath & "App_LocalResources/" & IO.Path.GetFileName(AppRelativeVirtualPath)
            End Get
        End Property

        Public ReadOnly Property IsEditable As Boolean
            Get
                Return DotNetNuke.Common.IsEditMode()
            End Get
        End Property

        Public Function EditUrl(ByVal KeyName As String, ByVal KeyValue As String, ByVal ControlKey As String, ByVal ParamArray AdditionalParameters As String()) As String
            Dim query As String = String.Format("tabid={0}&mid={1}&ctl={2}", TabId, ModuleId, ControlKey)
            If Not String.IsNullOrEmpty(KeyName) Then query &= "&" & KeyName & "=" & KeyValue
            For Each p As String In AdditionalParameters
                query &= "&" & p
            Next
            Return DotNetNuke.Common.HostUrl(query)
        End Function

        Public Function GetNextActionID() As Integer
            p_NextActionId += 1
            Return p_NextActionId
        End Function
    End Class
End Namespace

Namespace Entities.Modules.Actions
    Public Class ModuleAction
        Public Property ID As Integer
        Public Property Title As String
        Public Property Url As String
        Public Property Visible As Boolean
    End Class

    Public Class ModuleActionCollection
        Inherits List(Of ModuleAction)

        Public Overloads Function Add(ByVal ID As Integer, ByVal Title As String, ByVal CmdName As String, ByVal CmdArg As String, ByVal Icon As String, ByVal Url As String, ByVal UseActionEvent As Boolean, ByVal Secure As DotNetNuke.Security.SecurityAccessLevel, ByVal Visible As Boolean, ByVal NewWindow As Boolean) As ModuleAction
            ' Only the id, title, url and visibility are kept, and the command, icon, security
            ' level and window flag are dropped, unlike DotNetNuke, which keeps them all and hides
            ' an action from users below its security level.
            Dim action As New ModuleAction With {.ID = ID, .Title = Title, .Url = Url, .Visible = Visible}
            Add(action)
            Return action
        End Function
    End Class
End Namespace
