' Stand-in for the DotNetNuke host program (no registry serves it): only the members that the
' modules call. Null values, the host page URL and the host's exception log.
Imports System.Web.UI.WebControls

Namespace Common.Utilities
    Public NotInheritable Class Null
        Public Const NullString As String = ""
        Public Const NullInteger As Integer = -1
        Public Const NullBoolean As Boolean = False
        Public Shared ReadOnly NullDate As DateTime = DateTime.MinValue

        ''' <summary>DBNullValue for Nothing or for a field equal to its type's null value, else the field.</summary>
        Public Shared Function GetNull(ByVal Field As Object, ByVal DBNullValue As Object) As Object
            If Field Is Nothing OrElse Field Is DBNull.Value Then Return DBNullValue
            If TypeOf Field Is String AndAlso CStr(Field) = NullString Then Return DBNullValue
            If TypeOf Field Is Integer AndAlso CInt(Field) = NullInteger Then Return DBNullValue
            If TypeOf Field Is Boolean AndAlso CBool(Field) = NullBoolean Then Return DBNullValue
            If TypeOf Field Is DateTime AndAlso CDate(Field) = NullDate Then Return DBNullValue
            Return Field
        End Function
    End Class
End Namespace

Namespace Common
    Public Module Globals
        ''' <summary>The host page URL of the current tab.</summary>
        Public Function NavigateURL() As String
            Return HostUrl("tabid=" & HttpContext.Current.Request.Params("tabid"))
        End Function

        ''' <summary>The host page (Default.aspx at the site's root) with the query given.</summary>
        Friend Function HostUrl(ByVal query As String) As String
            Return HttpRuntime.AppDomainAppVirtualPath.TrimEnd("/"c) & "/Default.aspx?" & query
        End Function

        ''' <summary>The stand-in's one signed-in user is the administrator, always in edit mode.</summary>
        Public Function IsEditMode() As Boolean
            Return True
        End Function
    End Module
End Namespace

Namespace Services.Exceptions
    Public Module Exceptions
        ''' <summary>Writes to the host's log (the standard error of the ASP.NET host).</summary>
        Public Sub LogException(ByVal ex As Exception)
            Console.Error.WriteLine("[DotNetNuke] " & ex.ToString())
        End Sub

        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception)
            ProcessModuleLoadException(ctrl, exc, True)
        End Sub

        Public Sub ProcessModuleLoadException(ByVal ctrl As Control, ByVal exc As Exception, ByVal display As Boolean)
            LogException(exc)
            If display Then DotNetNuke.UI.Skins.Skin.AddModuleMessage(ctrl, exc.Message, DotNetNuke.UI.Skins.Controls.ModuleMessage.ModuleMessageType.RedError)
        End Sub
    End Module
End Namespace

Namespace Services.Localization
    Public NotInheritable Class Localization
        ''' <summary>The value of &lt;data name="key"&gt; in the .resx file under the site, or Nothing.</summary>
        Public Shared Function GetString(ByVal key As String, ByVal resourceFile As String) As String
            If Not resourceFile.EndsWith(".resx", StringComparison.OrdinalIgnoreCase) Then resourceFile &= ".resx"
            Dim doc As New System.Xml.XmlDocument()
            doc.Load(System.Web.Hosting.HostingEnvironment.MapPath(resourceFile))
            For Each data As System.Xml.XmlElement In doc.SelectNodes("/root/data")
                If data.GetAttribute("name") = key Then Return data.SelectSingleNode("value").InnerText
            Next
            Return Nothing
        End Function
    End Class
End Namespace

Namespace UI.Skins
    Public NotInheritable Class Skin
        ''' <summary>Shows the message at the top of the module.</summary>
        Public Shared Sub AddModuleMessage(ByVal ctrl As Control, ByVal message As String, ByVal type As Controls.ModuleMessage.ModuleMessageType)
            ctrl.Controls.AddAt(0, New LiteralControl(String.Format("<div class=""dnnModuleMessage {0}"">{1}</div>", type, message)))
        End Sub
    End Class
End Namespace

Namespace UI.Skins.Controls
    Public Class ModuleMessage
        Public Enum ModuleMessageType
            RedError
        End Enum
    End Class
End Namespace

Namespace UI.UserControls
    ''' <summary>The field label of the module markup: renders its text.</summary>
    Public Class LabelControl
        Inherits WebControl

        Public Property Text As String

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Label)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            writer.WriteEncodedText(Text)
        End Sub
    End Class
End Namespace

Namespace UI.Utilities
    Public NotInheritable Class ClientAPI
        Public Shared Sub RegisterStartUpScript(ByVal page As Page, ByVal key As String, ByVal script As String)
            page.ClientScript.RegisterStartupScript(page.GetType(), key, script, False)
        End Sub
    End Class
End Namespace

Namespace Security
    Public Enum SecurityAccessLevel
        View
        Edit
    End Enum

    Public Class PortalSecurity
        Public Enum FilterFlag
            NoMarkup = 1
        End Enum

        ''' <summary>NoMarkup strips the markup tags from the text.</summary>
        Public Function InputFilter(ByVal text As String, ByVal flag As FilterFlag) As String
            If flag = FilterFlag.NoMarkup Then text = System.Text.RegularExpressions.Regex.Replace(text, "<[^>]*>", "")
            Return text
        End Function

        ''' <summary>Whether the signed-in user may edit the module: the administrator edits every module.</summary>
        Public Shared Function HasEditPermissions(ByVal ModuleId As Integer) As Boolean
            Return Entities.Users.UserController.GetCurrentUserInfo().IsInRole(New Entities.Portals.PortalSettings().AdministratorRoleName)
        End Function
    End Class
End Namespace
