Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' The started site (README's start command) and its database, for the modules' tests; SITE_URL
''' and SITE_DB point elsewhere.
''' </summary>
Friend Module Site
    Public ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://localhost:8080")
    Public ReadOnly Db As String = If(Environment.GetEnvironmentVariable("SITE_DB"), "Server=localhost;Database=qualaria;User ID=qualaria;Password=qualaria")
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})

    Public Function GetPage(ByVal path As String) As String
        Return Client.GetStringAsync(Url & path).Result
    End Function

    ''' <summary>Loads the page, then posts its form back as a click on target would, with the fields changed.</summary>
    Public Function PostBack(ByVal path As String, ByVal target As String, ByVal ParamArray fields As String()) As HttpResponseMessage
        Dim form As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(GetPage(path), "<input type=""(?:hidden|text)"" (?:value=""(?<v>[^""]*)"" )?name=""(?<n>[^""]+)""(?: id=""[^""]*"" value=""(?<v>[^""]*)"")?")
            form(m.Groups("n").Value) = HttpUtility.HtmlDecode(m.Groups("v").Value)
        Next
        form("__EVENTTARGET") = target
        For i As Integer = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Client.PostAsync(Url & path, New FormUrlEncodedContent(form)).Result
    End Function

End Module
