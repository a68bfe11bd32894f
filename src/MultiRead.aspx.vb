' Serves the multi-read page: it refuses visitors whose session lacks the login flag, then lists
' the objects under the query-string reference and reads one or two typed property names from each
' through the session's SOAP client, writing the results into an HTML table. Page_Load must run
' first, since it sets the client, security object and ref that btnClick_Submit uses. The click
' handler runs in a fixed order: authenticate GetObjectList, fetch the children, convert them to
' references, then authenticate and call ReadPropertyMultiple against the device reference.
Option Explicit On 

Imports System
Imports System.Web.UI
Imports System.Text
Imports System.Web.UI.WebControls
Imports MSSOAPLib30
Imports MetasysSystemSecureDataAccess

Public Class MultiRead
    Inherits SampleAppBase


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

    Protected WithEvents parameter1 As TextBox
    Protected WithEvents parameter2 As TextBox
    Protected WithEvents outputTable As Label
    Protected WithEvents reference As Label
    Protected WithEvents Requiredfieldvalidator1 As RequiredFieldValidator
    Protected WithEvents Button1 As Button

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
        ' The reference is HTML-encoded because it comes straight from the URL and is shown as
        ' page text.
        reference.Text = Server.HtmlEncode(ref)
    End Sub

    Protected Sub btnClick_Submit(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim OutText As New StringBuilder("<table>")
        Dim Child As String() = Nothing
        Dim Properties As String()
        Dim PropertyValues As String() = Nothing
        Dim i, j, k As Integer
        Dim ReadActionStatusCode As Integer
        Dim ChildInfo As ObjectInfo

        If ref Is Nothing Or ref = String.Empty Then
            OutText.Append(outTableRow("Status Code", "<b>Error encountered prior to basic web services call</b><br />No reference selected"))

        Else

            ' Properties always holds parameter1 and holds parameter2 only when it is non-empty,
            ' so PropertyCount is 1 or 2.
            ReDim Properties(0)
            Properties(0) = parameter1.Text
            If parameter2.Text <> "" Then
                ReDim Preserve Properties(1)
                Properties(1) = parameter2.Text
            End If

            Dim PropertyCount As Integer = UBound(Properties) + 1

            ' Each web service call is preceded by an authentication call for the same method
            ' name, and only a zero status lets the flow continue.
            ReadActionStatusCode = CInt(InitMethodAuthentication("GetObjectList", ref))

            If ReadActionStatusCode = 0 Then
                ReadActionStatusCode = SoapClient.GetObjectList(ref, Child)
                If ReadActionStatusCode = 0 Then
                    If Not (Child Is Nothing) Then
                        For i = 0 To UBound(Child)
                            ' Each raw child entry is replaced in place by its reference string,
                            ' so the same array can be passed to ReadPropertyMultiple.
                            ChildInfo = New ObjectInfo(Child(i))
                            Child(i) = ChildInfo.Reference.ToString
                        Next
                    End If
                End If
                If Child Is Nothing Then
                    OutText.Append(outTableRow("Status Code", "<b>Error encountered prior to basic web services call</b><br />No objects found on the selected device or folder"))
                Else

                    ' The call goes to the device, not the folder: for ref "SITE:NAE1/Folder.AV1",
                    ' DeviceReference is "SITE:NAE1". Parse throws FormatException when ref has no
                    ' site-host:device-host part.
                    ReadActionStatusCode = CInt(InitMethodAuthentication("ReadPropertyMultiple", FullyQualifiedReference.Parse(ref).DeviceReference))
                    If ReadActionStatusCode = 0 Then
                        ReadActionStatusCode = SoapClient.ReadPropertyMultiple(FullyQualifiedReference.Parse(ref).DeviceReference, Child, Properties, PropertyValues)

                        OutText.Append(outTableRow("Status Code", CStr(ReadActionStatusCode)))
                        If ReadActionStatusCode = 0 Then
                            For j = 0 To UBound(Child)
                                OutText.Append("<tr><td colspan='2'>" & _
                                                     "<br /><br /><b>" & _
                                                     "Object: " & Server.HtmlEncode(Child(j)) & _
                                                     "</b></td></tr>")

                                For k = 0 To PropertyCount - 1
                                    ' PropertyValues is flat, one block of PropertyCount values
                                    ' per object, so object j and property k sit at
                                    ' j*PropertyCount+k. With two properties, object 2 and
                                    ' property 1 give index 5.
                                    OutText.Append(outTableRow("Property Name " & CStr(k + 1), Server.HtmlEncode(Properties(k))) & _
                                                   outTableRow("Property Value " & CStr(k + 1), Server.HtmlEncode(PropertyValues(j * PropertyCount + k))))
                                Next
                            Next
                        End If
                    End If

                End If
            End If
        End If
        outputTable.Text = OutText.Append("</table>").ToString()
    End Sub

End Class
