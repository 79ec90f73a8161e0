Imports System.Web.UI.WebControls

''' <summary>
''' Opened by EditRule's Test link: the feed at FeedUrl before and after the one rule given by
''' LookFor and ReplaceWith.
''' </summary>
Public Class FeedRuleTest
    Inherits System.Web.UI.Page

    Protected litBefore As Literal
    Protected litAfter As Literal

    Private Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Dim rule As New FeedRuleInfo With {.LookFor = Request.Params("LookFor"), .ReplaceWith = Request.Params("ReplaceWith")}
        Dim xml As String = FeedHandlerController.ImportXmlFeed(Request.Params("FeedUrl"))
        litBefore.Text = Server.HtmlEncode(xml)
        litAfter.Text = Server.HtmlEncode(FeedHandlerController.ApplyFeedRules(xml, New FeedRuleInfoCollection({rule})))
    End Sub

End Class
