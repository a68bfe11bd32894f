' Stand-in for the COM security library (MetasysSystemSecureDataAccess.MSSDAAPI) that checks an
' account against the site director and then issues an access token before each web service call.
Imports MSSOAPLib30

Namespace MetasysSystemSecureDataAccess

    Public Class MSSDAAPI

        Private accountAccepted As Boolean

        ''' <summary>True only for an account of the client's site file.</summary>
        Public Function CanConnect(ByVal client As SoapClient30, ByVal user As String, ByVal password As String) As Boolean
            accountAccepted = client.Director.HasUser(user, password)
            Return accountAccepted
        End Function

        ''' <summary>0 and a token once an account has been accepted, else nonzero and the error text.</summary>
        Public Function InitMethodAuthentication(ByVal timeStamp As String, ByVal methodName As String, _
            ByVal refName As String, ByRef accessToken As String) As Long
            If Not accountAccepted Then
                accessToken = "no account has signed in"
                Return 1
            End If
            accessToken = Guid.NewGuid().ToString()
            Return 0
        End Function

    End Class

End Namespace
