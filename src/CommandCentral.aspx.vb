Option Explicit On 

Imports System
Imports System.Web.UI.WebControls
Imports MSSOAPLib30
Imports MetasysSystemSecureDataAccess

''' <summary>
''' Shows the present value of the site, device or object that the tree links to.
''' </summary>
Public Class CommandCentral
    Inherits SampleAppBase

    Protected WithEvents reference As Label
    Protected WithEvents outputTable As Label

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Re-directs back to Login Page, If Session does not contain login creditials.
        If (Not Session("loginSucceeded")) Then
            Response.Write("You are not authorized to use this application.  Please <a href='login.aspx' target='_top'>log in</a> first.")
            Response.End()
        End If

        ' Initialize SoapClient and MetasysSystemSecureddataAccess
        SoapClient = DirectCast(Session("soapClient"), SoapClient30)
        JCISecurity = DirectCast(Session("jciSecurity"), MSSDAAPI)

        ' get reference string from URL
        ref = Request.QueryString("ref")
        ' The reference comes from the query string, so it is HTML-encoded before display.
        reference.Text = Server.HtmlEncode(ref)
        outputTable.Text = "<table>" & outTableRow("Present Value", getPresentValue()) & "</table>"
    End Sub

End Class
