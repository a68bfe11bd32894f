' Stand-in for the site director's basic web services, which can't be had here. It answers from a
' site file (XML) named by the environment variable SITE_FILE, which describes the site, its
' devices, their objects and property values, and the accounts that may sign in. References take the
' form SITE:DEVICE/itemref, and the site itself answers at SITE:SITE/$site.
Imports System.Runtime.InteropServices
Imports System.Xml

Friend Class SiteDirector

    Private Const OfflineException As String = "JohnsonControls.MetasysIII.SiteDirector.DeviceNotOnlineException"
    Private ReadOnly site As XmlElement

    Friend Sub New(ByVal fileName As String)
        Dim document As New XmlDocument()
        document.Load(fileName)
        site = document.DocumentElement
    End Sub

    Friend Function Devices() As XmlNodeList
        Return site.SelectNodes("device")
    End Function

    Friend Function HasUser(ByVal name As String, ByVal password As String) As Boolean
        For Each user As XmlElement In site.SelectNodes("user")
            If user.GetAttribute("name") = name AndAlso user.GetAttribute("password") = password Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The site, device or object that a reference names, or Nothing. A reference on an offline
    ''' device throws a COMException, as the site director does.</summary>
    Friend Function Find(ByVal reference As String) As XmlElement
        Dim parts() As String = reference.Split(New Char() {"/"c}, 2)
        Dim hosts() As String = parts(0).Split(":"c)
        Dim itemReference As String = If(parts.Length = 2, parts(1), String.Empty)
        If hosts.Length <> 2 OrElse hosts(0) <> site.GetAttribute("host") Then Return Nothing
        If hosts(1) = hosts(0) AndAlso itemReference = "$site" Then Return site

        For Each device As XmlElement In Devices()
            If device.GetAttribute("host") = hosts(1) Then
                If device.GetAttribute("offline") = "true" Then
                    Throw New COMException("Server was unable to process request. ---> " & OfflineException & ": " & parts(0))
                End If
                If itemReference = String.Empty Then Return device
                For Each item As XmlElement In device.SelectNodes(".//object")
                    If item.GetAttribute("ref") = itemReference Then Return item
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>The device that holds a device or object.</summary>
    Friend Function DeviceOf(ByVal node As XmlElement) As XmlElement
        Return CType(node.SelectSingleNode("ancestor-or-self::device"), XmlElement)
    End Function

    ''' <summary>The "reference,classification,type" entry of a device or object.</summary>
    Friend Function Entry(ByVal node As XmlElement) As String
        Dim reference As String = site.GetAttribute("host") & ":" & DeviceOf(node).GetAttribute("host")
        If node.Name = "object" Then reference &= "/" & node.GetAttribute("ref")
        Return reference & "," & node.GetAttribute("classification") & "," & node.GetAttribute("type")
    End Function

    ''' <summary>The named property of a node, or Nothing.</summary>
    Friend Function FindProperty(ByVal node As XmlElement, ByVal name As String) As XmlElement
        If node Is Nothing Then Return Nothing
        For Each item As XmlElement In node.SelectNodes("property")
            If item.GetAttribute("name") = name Then Return item
        Next
        Return Nothing
    End Function

End Class
