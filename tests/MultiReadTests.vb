Imports Xunit

Public Class MultiReadTests

    ''' <summary>
    ''' The page is loaded first so that Post can copy its hidden fields, then the two names are
    ''' submitted with the Read button and the tag-free text is returned.
    ''' </summary>
    Private Shared Function Read(ByVal query As String, ByVal name1 As String, ByVal name2 As String) As String
        Dim session As SiteSession = SiteSession.SignedIn()
        session.GetPage("MultiRead.aspx" & query)
        Return SiteSession.TextOf(session.Post("parameter1", name1, "parameter2", name2, "Button1", "Read"))
    End Function

    <Fact>
    Public Sub ReadsTwoPropertiesOfEveryObjectInAFolder()
        ' Values are grouped by object in the folder's child order, and an empty unit is expected
        ' as a literal &nbsp; because TextOf strips tags but decodes no entities.
        Assert.Contains("Status Code: 0 " & _
            "Object: SITE1:NAE1/Floor1.ZN-T Property Name 1: Present Value Property Value 1: 72.5 Property Name 2: Units Property Value 2: deg F " & _
            "Object: SITE1:NAE1/Floor1.ZN-SP Property Name 1: Present Value Property Value 1: 70 Property Name 2: Units Property Value 2: deg F " & _
            "Object: SITE1:NAE1/Floor1.FAN Property Name 1: Present Value Property Value 1: On Property Name 2: Units Property Value 2: &nbsp; ",
            Read("?ref=SITE1%3aNAE1%2fFloor1", "Present Value", "Units"))
    End Sub

    <Fact>
    Public Sub ReadsOneValueAnObjectForOneName()
        ' An empty second name is expected to drop the second column entirely rather than show an
        ' empty one.
        Dim page As String = Read("?ref=SITE1%3aNAE1%2fFloor1", "Present Value", "")
        Assert.Contains("Status Code: 0 " & _
            "Object: SITE1:NAE1/Floor1.ZN-T Property Name 1: Present Value Property Value 1: 72.5 " & _
            "Object: SITE1:NAE1/Floor1.ZN-SP Property Name 1: Present Value Property Value 1: 70 " & _
            "Object: SITE1:NAE1/Floor1.FAN Property Name 1: Present Value Property Value 1: On ", page)
        Assert.DoesNotContain("Property Name 2", page)
    End Sub

    <Fact>
    Public Sub SaysWhatIsMissing()
        ' With no query there is no reference at all, while a reference to Floor2 is expected to
        ' yield the no-objects message.
        Assert.Contains("No reference selected", Read("", "Present Value", ""))
        Assert.Contains("No objects found", Read("?ref=SITE1%3aNAE1%2fFloor2", "Present Value", ""))
    End Sub

End Class
