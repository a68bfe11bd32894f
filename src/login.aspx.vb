Option Explicit On 

Imports System
Imports MSSOAPLib30
Imports MetasysSystemSecureDataAccess
Imports System.Web.UI

Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents userName As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFVlogin As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldvalidator1 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents userPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents RFVpassword As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents Requiredfieldvalidator2 As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents btnLogin As System.Web.UI.WebControls.Button

    Protected SoapClient As SoapClient30
    Protected JALBERIOSecurity As MSSDAAPI
    ''' <summary>
    ''' Shared path of the basic web services, the same for every session.
    ''' </summary>
    Private Shared metasysLocation As String = "/MetasysIII/WS/BasicServices.asmx"
    Dim siteDirector As String = "localhost"


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included, so the flag is False whenever this page is
    ''' shown or posted. MainPage and MultiRead refuse access until it is True again.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Explicitly setting it false because the session value of this is not destroyed when session is killed
        ' when a new login page is shown
        Session("loginSucceeded") = False
    End Sub

    ''' <summary>
    ''' Signs in to the site director with the typed account; the client and the security object
    ''' then serve every page of the session.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        SoapClient = New SoapClient30
        SoapClient.MSSoapInit("http://" & siteDirector & metasysLocation)
        JALBERIOSecurity = New MSSDAAPI
        If JALBERIOSecurity.CanConnect(SoapClient, userName.Text, userPassword.Text) Then
            Session("soapClient") = SoapClient
            Session("jciSecurity") = JALBERIOSecurity
            Session("loginSucceeded") = True
            Response.Redirect("mainPage.aspx")
        Else
            Response.Write("Login failed: the user name or password is wrong.")
        End If
    End Sub

End Class
