Option Strict On
Option Explicit On

Imports System.Text

''' <summary>
''' Class used to manipulate a fully qualified reference. (similar to a URI)
''' </summary>
Friend Class FullyQualifiedReference

    ''' <summary>
    ''' Item reference that SiteReference appends after the site host name, giving "S:S/$site".
    ''' </summary>
    Public Const SiteItemReference As String = "$site"
    Private devHostName As String = String.Empty
    Private siteHostName As String = String.Empty
    Private itemRef As String = String.Empty
    Private lastFrag As String = String.Empty

    ''' <summary>
    ''' Construct using a Metasys Fully Qualified Reference.
    ''' </summary>
    ''' <param name="reference">
    ''' A Metasys formatted Fully Qualified Reference.
    ''' Format:  SiteHostname:DeviceHostName/ItemReference
    ''' </param>
    Friend Sub New(ByVal reference As String)
        ' Null or empty input leaves every part empty, so ToString returns an empty string
        ' instead of throwing.
        If (reference Is Nothing) OrElse (reference.Length = 0) Then
            Exit Sub
        End If

        ' A limit of two keeps every later slash in the item reference: "S:D/Folder/AV1" gives
        ' "S:D" and "Folder/AV1".
        Dim deviceSplitArray As String() = reference.Split(New Char() {"/"c}, 2)
        If deviceSplitArray.Length > 2 Then
            Throw New FormatException("Invalid reference string")
        End If

        Dim hostSplitArray As String() = deviceSplitArray(0).Split(New Char() {":"c}, 2)
        ' Reversed so index 0 is the device host and index 1 the site host: "S:D" becomes
        ' {"D", "S"}. Text with no colon gives one element and throws below.
        Array.Reverse(hostSplitArray)
        Select Case hostSplitArray.Length
            Case 2
                Me.siteHostName = hostSplitArray(1)
                Me.devHostName = hostSplitArray(0)
                ' Both host names are required; "S:" or ":D" is rejected.
                If (Me.devHostName = String.Empty) Or (Me.siteHostName = String.Empty) Then
                    Throw New FormatException("Invalid reference string")
                End If
            Case Else
                Throw New FormatException("Invalid reference string.")
        End Select

        If deviceSplitArray.Length = 2 Then
            Me.itemRef = deviceSplitArray(1)
        End If

        ' Find the proper splitter for the item reference
        Dim fragmentSpliter As String
        ' The splitter picks the last fragment: "S:D" gives "D", "S:D/Folder/AV1" gives "AV1",
        ' and "S:D/Folder.AV1" gives "AV1".
        If Me.itemRef.Length = 0 Then
            fragmentSpliter = ":"
        ElseIf Me.itemRef.IndexOf(".") = -1 Then
            fragmentSpliter = "/"
        Else
            fragmentSpliter = "."
        End If

        ' LastFragment is set only here; the property setters below do not update it.
        Me.lastFrag = reference.Substring(reference.LastIndexOf(fragmentSpliter) + 1)
    End Sub

    Friend Shared Function Parse(ByVal reference As String) As FullyQualifiedReference
        Return New FullyQualifiedReference(reference)
    End Function

    Public Overrides Function ToString() As String
        Return Format(Me.siteHostName, Me.devHostName, Me.itemRef)
    End Function

    ''' <summary>
    ''' Returns a string containing the formatted and properly delimited reference.
    ''' </summary>
    Private Function Format( _
        ByVal siteServerHostName As String, ByVal deviceHostName As String, ByVal itemReference As String) As String

        ' Host names must not be null. An empty item reference only drops the "/" part: ("S",
        ' "D", "") gives "S:D", ("S", "D", "X") gives "S:D/X".
        If deviceHostName Is Nothing Then
            Throw New ArgumentNullException("deviceHostName")
        End If

        If siteServerHostName Is Nothing Then
            Throw New ArgumentNullException("siteServerHostName")
        End If

        If itemReference Is Nothing Then
            itemReference = String.Empty
        End If

        ' An empty string comes back only when all three parts are empty, as for an instance
        ' built from empty input.
        If (siteServerHostName.Length + deviceHostName.Length + itemReference.Length) = 0 Then
            Return String.Empty
        End If

        Dim sb As New StringBuilder()
        sb.Append(siteServerHostName).Append(":")
        sb.Append(deviceHostName)
        If itemReference.Length > 0 Then
            sb.Append("/").Append(itemReference)
        End If
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Gets the last fragment (or property) of the fully qualified reference.
    ''' </summary>
    Friend ReadOnly Property LastFragment() As String
        Get
            Return Me.lastFrag
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the device hostname.
    ''' </summary>
    Friend Property DeviceHostname() As String
        Get
            Return Me.devHostName
        End Get
        Set(ByVal value As String)
            If (value Is Nothing) OrElse (value.Length = 0) Then
                Throw New FormatException("Invalid format for DeviceHostName")
            End If
            Me.devHostName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the site server hostname.
    ''' </summary>
    Friend Property SiteServerHostName() As String
        Get
            Return Me.siteHostName
        End Get
        Set(ByVal value As String)
            If (value Is Nothing) OrElse (value.Length = 0) Then
                Throw New FormatException("Invalid format for SiteServerHostName")
            End If
            Me.siteHostName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the item reference without the device hostname component.
    ''' </summary>
    Friend Property ItemReference() As String
        Get
            Return Me.itemRef
        End Get
        Set(ByVal value As String)
            ' Null is stored as empty, so Format and the length checks never see Nothing.
            If value Is Nothing Then
                Me.itemRef = String.Empty
            Else
                Me.itemRef = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the Site Reference Formed from the SiteServerHostname component.
    ''' </summary>
    Friend ReadOnly Property SiteReference() As String
        Get
            ' The site host fills both host parts: site host "S" gives "S:S/$site".
            Return Format(Me.SiteServerHostName, Me.SiteServerHostName, SiteItemReference)
        End Get
    End Property

    ''' <summary>
    ''' Gets the Device Reference Formed from the DeviceHostname component.
    ''' </summary>
    Friend ReadOnly Property DeviceReference() As String
        Get
            ' An empty item reference yields only "S:D", the form MultiRead addresses
            ' ReadPropertyMultiple to.
            Return Format(Me.SiteServerHostName, Me.DeviceHostname, String.Empty)
        End Get
    End Property
End Class
