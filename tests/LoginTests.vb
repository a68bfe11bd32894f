Imports Xunit

Public Class LoginTests

    <Fact>
    Public Sub TheSampleAccountLandsOnTheMainPage()
        Dim session As SiteSession = SiteSession.SignedIn()
        ' A successful sign-in ends on the main page, whose frameset loads the tree into one frame
        ' beside the content frame.
        Assert.Equal("/mainPage.aspx", session.Address.AbsolutePath)
        Assert.Contains("<frame name=""tree"" src=""NavigationTree.aspx"">", session.Page)
        Assert.Contains("<frame name=""content""", session.Page)
    End Sub

    <Fact>
    Public Sub AWrongPasswordStaysRefused()
        Dim session As SiteSession = SiteSession.SignIn("operator", "wrong")
        Assert.Equal("/login.aspx", session.Address.AbsolutePath)
        Assert.Contains("Login failed", session.Page)
        ' Refusal must not leave the session authorized, so a later request for the main page
        ' still gets the sign-in prompt.
        Assert.Contains("log in</a> first", session.GetPage("mainPage.aspx"))
    End Sub

    <Fact>
    Public Sub AnEmptyBoxIsStoppedByTheValidators()
        Dim session As SiteSession = SiteSession.SignIn("operator", "")
        Assert.Equal("/login.aspx", session.Address.AbsolutePath)
        Assert.Contains("Enter a password.", session.Page)
        ' Only the empty password box fails validation, so only its message appears.
        Assert.DoesNotContain("Enter a user name.", session.Page)
    End Sub

End Class
