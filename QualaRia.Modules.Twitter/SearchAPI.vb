Imports System.Configuration
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Xml
Imports DotNetNuke.Common.Utilities

''' <summary>
''' Asks the Twitter search service (its URL is the appSettings value TwitterSearchUrl) for the
''' Atom feed of the tweets that match the terms, and shows each tweet as HTML.
''' </summary>
Public NotInheritable Class SearchAPI

    ''' <summary>
    ''' Downloads the Atom feed from TwitterSearchUrl with "?q=" and the URL-encoded terms, so a
    ''' space becomes "+". Each a:entry becomes one div, and no entries gives an empty string.
    ''' Download and XML parse exceptions reach the caller.
    ''' </summary>
    Public Shared Function GetSearchResults(ByVal SearchTerms As String, ByVal AuthorSaidText As String) As String
        Dim atom As New XmlDocument
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            atom.LoadXml(client.DownloadString(ConfigurationManager.AppSettings("TwitterSearchUrl") & "?q=" & HttpUtility.UrlEncode(SearchTerms)))
        End Using
        Dim ns As New XmlNamespaceManager(atom.NameTable)
        ' The Atom elements live in this namespace, so XPath written without the "a" prefix would
        ' match nothing.
        ns.AddNamespace("a", "http://www.w3.org/2005/Atom")

        Dim html As New StringBuilder
        For Each entry As XmlNode In atom.SelectNodes("/a:feed/a:entry", ns)
            Dim author As New AuthorInfo(Value(entry, "a:author/a:name", ns), Value(entry, "a:author/a:uri", ns))
            ' a:published must be present and in XML date-time form, or XmlConvert throws; the
            ' value is read as UTC. The image comes from the href of the link with rel='image'.
            Dim tweet As New TweetInfo(Value(entry, "a:id", ns), XmlConvert.ToDateTime(Value(entry, "a:published", ns), XmlDateTimeSerializationMode.Utc), Value(entry, "a:title", ns), Value(entry, "a:link[@rel='alternate']/@href", ns), Value(entry, "a:link[@rel='image']/@href", ns), author)
            ' {1} appears twice, as the alt text and as the author link text. Attribute values go
            ' through HtmlAttributeEncode and text through HtmlEncode, and {6} prints the UTC
            ' time, e.g. "10:30".
            html.AppendFormat("<div class=""tweet""><img src=""{0}"" alt=""{1}"" /><a href=""{2}"">{1}</a> {3} <a href=""{4}"">{5}</a> <span class=""published"">{6:yyyy-MM-dd HH:mm}</span></div>",
                HttpUtility.HtmlAttributeEncode(tweet.Image), HttpUtility.HtmlEncode(tweet.Author.Name), HttpUtility.HtmlAttributeEncode(tweet.Author.Uri),
                HttpUtility.HtmlEncode(AuthorSaidText), HttpUtility.HtmlAttributeEncode(tweet.Link), HttpUtility.HtmlEncode(tweet.Title), tweet.Published)
        Next
        Return html.ToString
    End Function

    ''' <summary>
    ''' Returns the InnerText of the first match, or an empty string when nothing matches, so a
    ''' missing element gives an empty attribute rather than an error.
    ''' </summary>
    Private Shared Function Value(ByVal entry As XmlNode, ByVal xpath As String, ByVal ns As XmlNamespaceManager) As String
        Dim node As XmlNode = entry.SelectSingleNode(xpath, ns)
        Return If(node Is Nothing, Null.NullString, node.InnerText)
    End Function

End Class
