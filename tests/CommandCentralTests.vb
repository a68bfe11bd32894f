Imports Xunit

Public Class CommandCentralTests

    ''' <summary>
    ''' Each call signs in afresh, escapes the reference for the query string and reduces the page
    ''' to tag-free text, so one assertion can span the label and its value.
    ''' </summary>
    Private Shared Function Show(ByVal reference As String) As String
        Return SiteSession.TextOf(SiteSession.SignedIn().GetPage("CommandCentral.aspx?ref=" & Uri.EscapeDataString(reference)))
    End Function

    <Fact>
    Public Sub APointShowsItsPresentValue()
        Assert.Contains("Reference: SITE1:NAE1/Floor1.ZN-T Present Value: 72.5 ", Show("SITE1:NAE1/Floor1.ZN-T"))
    End Sub

    <Fact>
    Public Sub AnObjectOnTheOfflineDeviceShowsThatItIsOffline()
        ' Any lookup on an offline device throws instead of returning a value.
        Assert.Contains("Present Value: Device is offline. ", Show("SITE1:NAE2/AHU1"))
    End Sub

    <Fact>
    Public Sub TheSiteHasNoPresentValue()
        Assert.Contains("Reference: SITE1:SITE1/$site Present Value: Not available ", Show("SITE1:SITE1/$site"))
    End Sub

End Class
