' Serves a feed as XML over HTTP. It reads mid, fid and ic from the request, loads the feed
' record, imports the feed's XML and runs the feed's rules over it before writing the result.
' ProcessRequest checks the ids, calls BindData (import, then rules) and falls back to an error
' document when nothing was produced. The handled problems are reported as a small XML error
' document rather than as an HTTP error. Each value is parsed or loaded once and then cached in a
' field for the rest of the request.
#Region " Namespaces "

Imports System.Text
Imports System.Web
Imports System.Web.SessionState
Imports System.Xml.XPath
Imports System.Xml
Imports System.Net
Imports DotNetNuke.Services.Exceptions
Imports DotNetNuke.Common.Utilities
Imports DotNetNuke.Common

#End Region

Public Class Feed : Implements IHttpHandler, IRequiresSessionState

#Region " Declarations (fields, properties) "

    ''' <summary>
    ''' Per-request caches. IsReusable returns False, so each request gets a new handler and these
    ''' values never carry over between requests.
    ''' </summary>
    Private p_ModuleId As Integer = Null.NullInteger
    Private p_FeedId As Integer = Null.NullInteger
    Private p_ItemCount As Integer = Null.NullInteger
    Private p_XmlFeed As String = String.Empty
    Private p_Feed As FeedInfo = Nothing
    Private p_FeedRules As FeedRuleInfoCollection = Nothing

    Private ReadOnly Property Context() As HttpContext
        Get
            Return HttpContext.Current
        End Get
    End Property

    Private ReadOnly Property ModuleId() As Integer
        Get
            If Not p_ModuleId = Null.NullInteger Then
                Return p_ModuleId
            End If
            Dim req = Context.Request.Params("mid")
            If Not req Is Nothing Then
                ' A non-numeric mid, fid or ic makes Integer.Parse throw; ProcessRequest has no
                ' Catch, so the exception leaves the handler.
                p_ModuleId = Integer.Parse(req.ToString, System.Globalization.NumberStyles.Integer)
            End If
            Return p_ModuleId
        End Get
    End Property

    Private ReadOnly Property FeedId() As Integer
        Get
            If Not p_FeedId = Null.NullInteger Then
                Return p_FeedId
            End If
            Dim req = Context.Request.Params("fid")
            If Not req Is Nothing Then
                p_FeedId = Integer.Parse(req.ToString, System.Globalization.NumberStyles.Integer)
            End If
            Return p_FeedId
        End Get
    End Property

    Private ReadOnly Property ItemCount() As Integer
        Get
            If Not p_ItemCount = Null.NullInteger Then
                Return p_ItemCount
            End If
            Dim req = Context.Request.Params("ic")
            If Not req Is Nothing Then
                p_ItemCount = Integer.Parse(req.ToString, System.Globalization.NumberStyles.Integer)
            End If
            ' A missing, zero or negative ic becomes 10; caching that 10 means later reads skip
            ' the parse.
            If p_ItemCount <= 0 Then
                p_ItemCount = 10
            End If
            Return p_ItemCount
        End Get
    End Property

    Private Property XmlFeed() As String
        Get
            Return p_XmlFeed
        End Get
        Set(ByVal value As String)
            p_XmlFeed = value
        End Set
    End Property

    Private ReadOnly Property Feed() As FeedInfo
        Get
            If p_Feed Is Nothing Then
                p_Feed = FeedHandlerController.GetFeed(FeedId)
            End If
            Return p_Feed
        End Get
    End Property

    Private ReadOnly Property FeedRules() As FeedRuleInfoCollection
        Get
            If p_FeedRules Is Nothing Then
                p_FeedRules = FeedHandlerController.GetFeedRules(FeedId)
            End If
            Return p_FeedRules
        End Get
    End Property

#End Region

#Region " IHttpHandler Implementation "

    Public Sub ProcessRequest(ByVal requestContext As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        requestContext.Response.ContentType = "text/xml"

        ' regular output
        If Not (ModuleId > 0 Or FeedId > 0) Then
            XmlFeed = ErrorOutput("There were missing parameters in your request.")
        ElseIf Feed Is Nothing Then
            ' Feed is looked up by fid here; when it is Nothing, BindData does nothing and this
            ' message is the output.
            XmlFeed = ErrorOutput("Your xml feed id is invalid.")
        End If

        BindData()

        ' This catches a feed without a FeedUrl, and an import that left XmlFeed empty.
        If String.IsNullOrEmpty(XmlFeed) Then
            XmlFeed = ErrorOutput("There was not a xml feed found associated with your request.")
        End If

        Context.Response.Write(XmlFeed)
    End Sub

    Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Private Methods "

    Private Sub BindData()
        If Not Feed Is Nothing AndAlso Not String.IsNullOrEmpty(Feed.FeedUrl) Then
            ' set the output variable
            ImportXmlFeed()
            ' Rules run on whatever ImportXmlFeed left in XmlFeed, including an error document
            ' that ImportXmlFeed produced.
            ApplyXmlFeedRules()
        End If
    End Sub

    Private Sub ApplyXmlFeedRules()
        If Not FeedRules Is Nothing AndAlso FeedRules.Count > 0 Then
            XmlFeed = FeedHandlerController.ApplyFeedRules(XmlFeed, FeedRules)
        End If
    End Sub

    Private Function ErrorOutput(ByVal ErrorText As String) As String
        Return ErrorOutput(ErrorText, Nothing)
    End Function

    ''' <summary>
    ''' CDATA lets messages and stack traces that contain &lt; or &amp; through without escaping;
    ''' for example, ErrorOutput("x") yields the XML declaration followed by
    ''' &lt;error&gt;&lt;errorText&gt;&lt;![CDATA[x]]&gt;&lt;/errorText&gt;&lt;/error&gt;.
    ''' </summary>
    Private Function ErrorOutput(ByVal ErrorText As String, ByVal err As Exception) As String

        Dim xmlStr As New StringBuilder(20)
        xmlStr.Append("<?xml version=""1.0"" encoding=""UTF-8"" ?>")

        xmlStr.AppendFormat("<{0}>", "error")

        xmlStr.AppendFormat("<{0}><![CDATA[{1}]]></{0}>", "errorText", ErrorText)

        If Not err Is Nothing Then
            xmlStr.AppendFormat("<{0}>", "exception")

            xmlStr.AppendFormat("<{0}><![CDATA[{1}]]></{0}>", "message", err.Message)
            xmlStr.AppendFormat("<{0}><![CDATA[{1}]]></{0}>", "stackTrace", err.StackTrace)

            xmlStr.AppendFormat("</{0}>", "exception")
        End If

        xmlStr.AppendFormat("</{0}>", "error")

        Return xmlStr.ToString
    End Function

    Private Sub ImportXmlFeed()
        Try
            ' Without an import URL, the content is imported by the mid request value, not by a
            ' field of the feed record.
            If String.IsNullOrEmpty(Feed.FeedImportUrl) Then
                XmlFeed = FeedHandlerController.ImportXmlFeed(ModuleId)
            Else
                XmlFeed = FeedHandlerController.ImportXmlFeed(Feed.FeedImportUrl)
            End If
        Catch wex As WebException
            LogException(wex)
            ' Only a timeout sets an error document; any other WebException is logged and leaves
            ' XmlFeed as it was.
            If wex.Status = WebExceptionStatus.Timeout Then
                XmlFeed = ErrorOutput("The requested xml feed has timed out.", wex)
            End If
        Catch ex As Exception
            LogException(ex)
            XmlFeed = ErrorOutput("An unknown error has occurred while trying to load the xml feed.", ex)
        End Try
    End Sub

#End Region

End Class
