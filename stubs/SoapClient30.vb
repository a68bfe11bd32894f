' Stand-in for the COM SOAP client (MSSOAPLib30.SoapClient30) through which the pages call the site
' director's basic web services. Only the members the pages call; each answers from the site file
' through SiteDirector. A nonzero code is an error.
Imports System.Globalization
Imports System.Xml

Namespace MSSOAPLib30

    Public Class SoapClient30

        Friend Director As SiteDirector

        ''' <summary>Connects to the web services at url: here, loads the site file of SITE_FILE.</summary>
        Public Sub MSSoapInit(ByVal url As String)
            Director = New SiteDirector(Environment.GetEnvironmentVariable("SITE_FILE"))
        End Sub

        ''' <summary>One "SITE:DEVICE,classification,type" entry a device of the site.</summary>
        Public Function GetDeviceList(ByVal reference As String, ByRef list As String()) As Integer
            Dim devices As XmlNodeList = Director.Devices()
            ReDim list(devices.Count - 1)
            For i As Integer = 0 To devices.Count - 1
                list(i) = Director.Entry(CType(devices(i), XmlElement))
            Next
            Return 0
        End Function

        ''' <summary>The direct children of a device or object, or Nothing where it has none.</summary>
        Public Function GetObjectList(ByVal reference As String, ByRef list As String()) As Integer
            Dim node As XmlElement = Director.Find(reference)
            If node Is Nothing Then Return 1
            Dim children As XmlNodeList = node.SelectNodes("object")
            list = Nothing
            If children.Count > 0 Then ReDim list(children.Count - 1)
            For i As Integer = 0 To children.Count - 1
                list(i) = Director.Entry(CType(children(i), XmlElement))
            Next
            Return 0
        End Function

        Public Function ReadProperty(ByVal reference As String, ByVal name As String, ByRef value As String, _
            ByRef numericValue As Double, ByRef unit As String, ByRef raw As String) As Integer
            Dim found As XmlElement = Director.FindProperty(Director.Find(reference), name)
            If found Is Nothing Then Return 1
            value = found.GetAttribute("value")
            raw = value
            unit = found.GetAttribute("unit")
            Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, numericValue)
            Return 0
        End Function

        ''' <summary>
        ''' Values grouped by object: object j, property k at j * names.Length + k, empty where the
        ''' object lacks the property. Every object must lie on the device.</summary>
        Public Function ReadPropertyMultiple(ByVal deviceReference As String, ByVal objectReferences As String(), _
            ByVal names As String(), ByRef values As String()) As Integer
            Dim device As XmlElement = Director.Find(deviceReference)
            Dim read(objectReferences.Length * names.Length - 1) As String
            For j As Integer = 0 To objectReferences.Length - 1
                Dim node As XmlElement = Director.Find(objectReferences(j))
                If device Is Nothing OrElse node Is Nothing OrElse Not Director.DeviceOf(node) Is device Then Return 1
                For k As Integer = 0 To names.Length - 1
                    Dim found As XmlElement = Director.FindProperty(node, names(k))
                    read(j * names.Length + k) = If(found Is Nothing, String.Empty, found.GetAttribute("value"))
                Next
            Next
            values = read
            Return 0
        End Function

    End Class

End Namespace
