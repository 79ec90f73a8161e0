' Stand-in for the Twitter search service (it can't be had here), served by the site at
' TwitterSearch.ashx: answers ?q= with an Atom feed of the tweets in its data file
' (App_Data/tweets.xml, an Atom feed) whose text holds every term of q, case aside.
Imports System.Linq
Imports System.Web
Imports System.Xml.Linq

Public Class SearchService
    Implements IHttpHandler

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim atom As XNamespace = "http://www.w3.org/2005/Atom"
        Dim feed As XDocument = XDocument.Load(context.Server.MapPath("~/App_Data/tweets.xml"))
        Dim terms As String() = If(context.Request.QueryString("q"), "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        For Each entry As XElement In feed.Root.Elements(atom + "entry").ToList()
            Dim text As String = entry.Element(atom + "title").Value
            If Not terms.All(Function(term) text.IndexOf(term, StringComparison.OrdinalIgnoreCase) >= 0) Then entry.Remove()
        Next
        context.Response.ContentType = "application/atom+xml"
        feed.Save(context.Response.Output)
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property
End Class
