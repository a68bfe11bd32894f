Public Class MainPage
    Inherits System.Web.UI.Page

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

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Validates that the user has logged in
        If (Not Session("loginSucceeded")) Then
            Response.Write("You are not authorized to use this application.  Please <a href='login.aspx' target='_top'>log in</a> first.")
            ' Ends the response so nothing after the sign-in message is rendered for a session
            ' whose loginSucceeded flag is not True.
            Response.End()
        End If
    End Sub

End Class
