' Stand-in for the DotNetNuke host program (no registry serves it): its Default.aspx, which places
' the modules of a tab, and its RSS.aspx, from the host's tables in MariaDB (stubs/host/host.sql).
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports System.Xml
Imports DotNetNuke.Entities.Modules
Imports Microsoft.ApplicationBlocks.Data

Namespace Framework
    ''' <summary>Default.aspx?tabid=T[&amp;mid=M][&amp;ctl=K]: the control K (empty: the view) of each module on tab T.</summary>
    Public Class DefaultPage
        Inherits PageBase

        Protected Overrides Sub OnInit(ByVal e As EventArgs)
            MyBase.OnInit(e)
            Dim moduleId As Object = If(Request.Params("mid"), CObj(DBNull.Value))
            Using dr As IDataReader = SqlHelper.ExecuteReader(ConfigurationManager.AppSettings("SiteSqlServer"), "host_GetTabModuleControls", Integer.Parse(Request.Params("tabid")), moduleId, If(Request.Params("ctl"), ""))
                While dr.Read()
                    ' Each module goes straight into the form in a plain panel, in row order,
                    ' unlike DotNetNuke, which places it in its pane of the tab's skin inside a
                    ' container.
                    Dim container As New Panel With {.CssClass = "DNNModuleContent"}
                    Form.Controls.Add(container)
                    Dim ctl As PortalModuleBase = DirectCast(LoadControl("~/" & dr("ControlSrc").ToString()), PortalModuleBase)
                    ctl.ID = "dnn_ctr" & dr("TabModuleId").ToString()
                    ctl.ModuleId = CInt(dr("ModuleId"))
                    ctl.TabModuleId = CInt(dr("TabModuleId"))
                    ctl.TabId = CInt(dr("TabId"))
                    ctl.PortalId = CInt(dr("PortalId"))
                    If TypeOf ctl Is IActionable Then
                        For Each action As Actions.ModuleAction In DirectCast(ctl, IActionable).ModuleActions
                            ' Visible actions become plain links above the module, where
                            ' DotNetNuke puts them in the container's action menu.
                            If action.Visible Then container.Controls.Add(New HyperLink With {.Text = action.Title, .NavigateUrl = action.Url, .CssClass = "ModuleAction"})
                        Next
                    End If
                    container.Controls.Add(ctl)
                End While
            End Using
        End Sub
    End Class

    ''' <summary>RSS.aspx?TabId=T&amp;ModuleId=M: an RSS 2.0 channel with one item for each module on tab T.</summary>
    Public Class RssPage
        Inherits Page

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
            Response.ContentType = "text/xml"
            Dim tabId As Integer = Integer.Parse(Request.Params("TabId"))
            Dim site As String = Request.Url.GetLeftPart(UriPartial.Authority)
            Using xml As XmlWriter = XmlWriter.Create(Response.Output)
                xml.WriteStartElement("rss")
                xml.WriteAttributeString("version", "2.0")
                xml.WriteStartElement("channel")
                xml.WriteElementString("title", "Tab " & tabId & ", module " & Request.Params("ModuleId"))
                xml.WriteElementString("link", site & DotNetNuke.Common.HostUrl("tabid=" & tabId))
                xml.WriteElementString("description", "The modules of tab " & tabId)
                Using dr As IDataReader = SqlHelper.ExecuteReader(ConfigurationManager.AppSettings("SiteSqlServer"), "host_GetTabModules", tabId)
                    While dr.Read()
                        Dim link As String = site & DotNetNuke.Common.HostUrl("tabid=" & tabId & "&mid=" & dr("ModuleId").ToString())
                        xml.WriteStartElement("item")
                        xml.WriteElementString("title", dr("ModuleTitle").ToString())
                        xml.WriteElementString("link", link)
                        xml.WriteElementString("guid", link)
                        xml.WriteEndElement()
                    End While
                End Using
                xml.WriteEndElement()
                xml.WriteEndElement()
            End Using
        End Sub
    End Class
End Namespace
