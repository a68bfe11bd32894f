Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Globalization

Imports System.Runtime.InteropServices

Imports MSSOAPLib30
Imports MSHeaderHandler30
Imports MetasysSystemSecureDataAccess

''' <summary>
''' Derived pages must set SoapClient and JCISecurity from the session before calling these methods;
''' NavigationTree does so in Page_Load.
''' </summary>
Public Class SampleAppBase
    Inherits System.Web.UI.Page

#Region " Class Variables "

    ''' <summary>
    ''' SOAP link to the PEER web service on the server.</summary>
    ''' <remarks>
    ''' This reference is passed around between pages, as we only make 
    ''' one connection to the web service from this server, for this user.
    ''' Once we verify that the "CanConnect" function returns true, we
    ''' pass this variable continually back to the server, and don't
    ''' try to reauthenticate after that</remarks>
    Protected SoapClient As SoapClient30

    ''' <summary>
    ''' The reference for the current object or device.  This is the same
    ''' reference that's passed to the PEER web service, so should be
    ''' fully resolved back to a device or object on the webserver.  There
    ''' are many functions and subs which can be counted up on to assume
    ''' that a reference is in this format</summary>
    Protected ref As String

    ''' <summary>
    ''' The function selected to be performed on the reference identified
    ''' above.</summary>
    ''' <remarks>
    ''' The CallRef.aspx page is the routing engine to which the page
    ''' refreshes.  It consists of a switch statement which will route
    ''' the page to any other aspx page which has this variable set
    ''' prior to the IIS pipeline handing off the page to the CallRef
    ''' code.  Any new page which performs an action on an object or
    ''' device should adhere to this standard for the sake of consistency
    ''' and simplicity</remarks>
    Protected funcSelected As String

    ''' <summary>
    ''' The interface object into the simplified LDP security access
    ''' points</summary>
    ''' <remarks>
    ''' This class takes care of all of the mundainties of issueing
    ''' access tokens, providing time stamps, and managing resource-level
    ''' and function-level access.  The class is constructed as a static 
    ''' class, so you don't need to perform a create, you simply reference
    ''' the object methods beneath Class.method</remarks>
    Protected JCISecurity As MSSDAAPI

#End Region ' ClassVariables

#Region " Class Methods "

    ''' <summary>
    ''' Read the "present value" of an object</summary>
    ''' <returns>A string representing the present value of the object</returns>
    ''' <remarks>
    ''' Most objects have an attribute (called "Present Value") which
    ''' generally provides the value of the object.  This is characerized
    ''' by two exceptions.  The first exception is for objects that 
    ''' don't have a present value, like a floor, trend, or schedule.
    ''' The second exception cases are for objects which range from
    ''' plain text to a matrix of bits and bytes</remarks>
    Public Function getPresentValue() As String
        Dim strName As String = "Present Value"
        Dim numericValue As Double
        Dim localUnit As String
        Dim rawValue As String
        Dim response As String
        Dim errorCode As Integer

        ' VB treats Nothing as equal to String.Empty, so a missing or empty reference returns "Not
        ' available" without a server call.
        If ref Is Nothing Or ref = String.Empty Then
            response = "Not available"
            Return response
        End If

        errorCode = Me.InitMethodAuthentication("ReadProperty", ref)
        If errorCode = 0 Then
            Try
                ' Only the formatted value is used. The numeric, unit and raw outputs are
                ' discarded.
                errorCode = SoapClient.ReadProperty(ref, strName, response, numericValue, localUnit, rawValue)
            Catch coe As COMException
                ' Trap the case where the device is offline or not responsive.  For these
                ' cases the standard Metasys Call sequence (ling and all that good stuff
                ' takes care of retries all by itself.
                If coe.Message.IndexOf("JohnsonControls.MetasysIII.SiteDirector.DeviceNotOnlineException") >= 0 Then

                    ' Do something about offline node here
                    response = "<font color='red'><b><i>Device is offline.</i></b></font>"
                Else
                    errorCode = -1
                End If
            End Try
        End If
        ' Covers an authentication failure, a nonzero ReadProperty code and any other COM error.
        If errorCode <> 0 Then
            response = "Not available"
        End If
        Return response
    End Function

    ''' <summary>
    ''' Create a string comprised of a form input opening and closing tag,
    ''' along with the current value of the variable whose value you
    ''' hope to update by sending the form.  This function thusly relies
    ''' on the traditional HTML routine to submit the value of the form
    ''' to the page upon a "submit" push button click action within the
    ''' scope of the page where the input box emerges.  It is usually
    ''' associated with a more user-friendly description of the value
    ''' in the object or device itself.</summary>
    ''' <param name="label">The human-friendly description of the current value</param>
    ''' <param name="value">The name of the input box used in the form.  This
    ''' value will be returned as an NVP name along with the device reference
    ''' in the Request.Form object when the "submit" button is clicked</param>
    ''' <param name="orgVal">The initial value placed in the input form</param>
    ''' <returns>An html string</returns>
    ''' <remarks>
    ''' This method was created to provide consistency in the creation
    ''' of views in CommandCentral.aspx, without running the risk of
    ''' any page overwriting the name of another page's variable</remarks>
    Protected Function inTableRow(ByVal label As String, ByVal value As String, ByVal orgVal As String) As String
        ' All three arguments are concatenated as they are, so callers must pass text already
        ' encoded for HTML and for a single-quoted attribute.
        Return "<tr><td>" & label & ":</td><td><input type='text' value='" & _
            orgVal & "' name='" & value & _
            "' size='20'></td></tr>"
    End Function

    ''' <summary>
    ''' Create an html string used to read and display the value of 
    ''' an object or device attribute</summary>
    ''' <param name="label">The human-friendly description of the value
    ''' you wish to write to the occuping html file</param>
    ''' <param name="value">The value of the attribute to be displayed</param>
    ''' <returns>An html string</returns>
    ''' <remarks>
    ''' This string is typically used to render read-only values to the
    ''' html file being built by a given aspx page</remarks>
    Protected Function outTableRow(ByVal label As String, ByVal value As String) As String
        Dim tmp As String
        ' An empty value renders &nbsp; so the bordered cell keeps its height. Nothing compares
        ' equal to "" as well.
        If value = "" Then
            tmp = "&nbsp;"
        Else
            tmp = value
        End If
        Return "<tr><td>" & label & ":</td><td><table border='2' cellspacing='0' width='280'><tr><td>" & tmp & "</td></tr></table></td></tr>"
    End Function

    ''' <summary>
    ''' Perform an authentication sequence for a given Metasys access to the LDP layer</summary>
    ''' <param name="methodName">The name of the method for which an access token will be issued</param>
    ''' <param name="refName">The object or device for which the token is geared</param>
    ''' <returns>A long denoting the error code reported by the MSSDAAPI layer</returns>
    ''' <remarks>
    ''' The string obtained as the result of a successful authentication sequence is
    ''' what should be passed to the SOAPHTTPConnector class in order to authenticate
    ''' the HTTP header for the object and service you wish to request.  Once you've
    ''' authenticated for any given refresh cycle for a single page, you may call
    ''' as many methods as you wish to with the same access key.  That said, you still
    ''' must authenticate at least once for every service needed.  As a result, you'll
    ''' be authenticating as often as you might be calling "CallRef.aspx"</remarks>
    Protected Function InitMethodAuthentication(ByVal methodName As String, _
        ByVal refName As String) As Long
        ' Clears cached culture data so that formatting uses the current culture settings rather
        ' than cached ones.
        System.Globalization.CultureInfo.CurrentCulture.ClearCachedData()
        ' create a timestamp to provide to the InitMethodAuthentication sequence.
        Dim timeStamp As String = _
            DateTime.UtcNow.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss'Z'")
        Dim accessToken As String
        Dim errorCode As Long
        errorCode = JCISecurity.InitMethodAuthentication(timeStamp, methodName, _
            refName, accessToken)

        ' On failure, the accessToken output is written as the error text. Callers only test for
        ' zero, and this message is already in the response.
        If errorCode <> 0 Then
            Response.Write("InitMethodAuthentication failed with the error: " & accessToken)
        End If
        Return errorCode
    End Function

#End Region ' Class Methods

End Class
