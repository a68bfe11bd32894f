Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>
''' One browser session on the running site at SITE_URL: its cookies, the address it is at and the
''' page it shows there.</summary>
Public Class SiteSession

    Private ReadOnly client As HttpClient
    Public Address As Uri
    Public Page As String

    Public Sub New()
        client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        client.BaseAddress = New Uri(If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/"))
    End Sub

    Public Shared Function SignedIn() As SiteSession
        Return SignIn("operator", "Sample1")
    End Function

    Public Shared Function SignIn(ByVal name As String, ByVal password As String) As SiteSession
        Dim session As New SiteSession()
        session.GetPage("login.aspx")
        session.Post("userName", name, "userPassword", password, "btnLogin", "Log in")
        Return session
    End Function

    Public Function GetPage(ByVal path As String) As String
        Return Show(client.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the form of the page shown, with its hidden fields and the given name, value pairs.</summary>
    Public Function Post(ByVal ParamArray fields() As String) As String
        Dim form As New List(Of KeyValuePair(Of String, String))
        For Each hidden As Match In Regex.Matches(Page, "type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            form.Add(New KeyValuePair(Of String, String)(hidden.Groups(1).Value, WebUtility.HtmlDecode(hidden.Groups(2).Value)))
        Next
        For i As Integer = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Show(client.PostAsync(Address, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>The text of a page without its tags, every run of white space one space.</summary>
    Public Shared Function TextOf(ByVal html As String) As String
        Return Regex.Replace(Regex.Replace(html, "<[^>]*>", " "), "\s+", " ")
    End Function

    Private Function Show(ByVal response As HttpResponseMessage) As String
        response.EnsureSuccessStatusCode()
        Address = response.RequestMessage.RequestUri
        Page = response.Content.ReadAsStringAsync().Result
        Return Page
    End Function

End Class
