' Stand-in for the Twitterizer library (no registry serves it): the OAuth types that the Twitter
' module's view declares, with the members it sets.

Public Class OAuthTokens
    Public Property AccessToken As String
    Public Property AccessTokenSecret As String
    Public Property ConsumerKey As String
    Public Property ConsumerSecret As String
End Class

Public Class OAuthTokenResponse
End Class
