' Stand-in for the DotNetNuke host program (no registry serves it): the data provider section of
' web.config, the provider factory, and the page helpers that the modules call.
Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Web.UI.HtmlControls
Imports System.Xml

Namespace Framework
    Public Class PageBase
        Inherits Page

        ''' <summary>A stylesheet link in the page's head.</summary>
        Public Shared Sub RegisterStyleSheet(ByVal page As Page, ByVal href As String)
            Dim link As New HtmlLink With {.Href = href}
            link.Attributes("rel") = "stylesheet"
            link.Attributes("type") = "text/css"
            page.Header.Controls.Add(link)
        End Sub
    End Class

    Public NotInheritable Class Reflection
        ''' <summary>An instance of objectNamespace.DefaultProvider from the assembly named.</summary>
        Public Shared Function CreateObject(ByVal providerType As String, ByVal objectNamespace As String, ByVal assemblyName As String) As Object
            Dim config As Providers.ProviderConfiguration = Providers.ProviderConfiguration.GetProviderConfiguration(providerType)
            Return Activator.CreateInstance(Type.GetType(objectNamespace & "." & config.DefaultProvider & ", " & assemblyName, True))
        End Function
    End Class
End Namespace

Namespace Framework.Providers
    Public Class Provider
        ''' <summary>Every attribute of the provider's element.</summary>
        Public ReadOnly Property Attributes As New NameValueCollection()

        Friend Sub New(ByVal element As XmlElement)
            For Each attribute As XmlAttribute In element.Attributes
                Attributes.Add(attribute.Name, attribute.Value)
            Next
        End Sub
    End Class

    ''' <summary>web.config's &lt;dotnetnuke&gt;&lt;TYPE defaultProvider=".."&gt;&lt;providers&gt;&lt;add name=".." ../&gt;.</summary>
    Public Class ProviderConfiguration
        Public Property DefaultProvider As String
        ''' <summary>The providers by name.</summary>
        Public ReadOnly Property Providers As New Hashtable()

        Public Shared Function GetProviderConfiguration(ByVal strProvider As String) As ProviderConfiguration
            Return DirectCast(ConfigurationManager.GetSection("dotnetnuke/" & strProvider), ProviderConfiguration)
        End Function
    End Class

    Public Class ProviderConfigurationHandler
        Implements IConfigurationSectionHandler

        Public Function Create(ByVal parent As Object, ByVal configContext As Object, ByVal section As XmlNode) As Object Implements IConfigurationSectionHandler.Create
            Dim config As New ProviderConfiguration With {.DefaultProvider = section.Attributes("defaultProvider").Value}
            For Each element As XmlElement In section.SelectNodes("providers/add")
                config.Providers(element.GetAttribute("name")) = New Provider(element)
            Next
            Return config
        End Function
    End Class
End Namespace
