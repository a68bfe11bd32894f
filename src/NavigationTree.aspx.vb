Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO

Imports System.Runtime.InteropServices

Imports MSSOAPLib30
Imports MSHeaderHandler30
Imports MetasysSystemSecureDataAccess

''' <summary>
''' Builds one script file at a fixed path in the application folder, so every user and session
''' shares the same tree until it is rebuilt.
''' </summary>
Public Class NavigationTree
    Inherits SampleAppBase

#Region " Web Form Designer Generated Code "

    Protected WithEvents rebuildButton As System.Web.UI.WebControls.Button

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Member names become page file names through ToString in NodeLink (MultiRead gives
    ''' "MultiRead.aspx"), so renaming a member changes the generated links.
    ''' </summary>
    Private Enum TargetPage
        MultiRead
        CommandCentral
    End Enum
#End Region

#Region " Class Variables "

    ''' <summary>
    ''' Flag denoting whether or not "Extension" items should appear in the nav tree</summary>
    ''' <remarks>
    ''' Extension items typically appear as raw database links in object metadata</remarks>
    Protected Shared ShowExtensions As Boolean = False

    ''' <summary>
    ''' Lets one request at a time write the shared nodes file</summary>
    Private Shared ReadOnly nodesFileLock As New Object
#End Region ' Class Variables

#Region " Class Methods "

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Session("loginSucceeded") Then
            Response.Write("You have not beeen authenticated to use this application." & _
                "  Please <a href='login.aspx' target='_top'>log in</a> first.")
            ' Response.End stops the request here, so the session casts below are never reached
            ' without a successful login.
            Response.End()
        End If

        ' Page fields do not survive between requests, so the client and the security object are
        ' taken from the session on every load.
        SoapClient = CType(Session("soapClient"), SoapClient30)
        JCISecurity = CType(Session("jciSecurity"), MetasysSystemSecureDataAccess.MSSDAAPI)

        ' The file is generated only when absent; afterwards only the rebuild button regenerates
        ' it, so added or removed devices appear only after a rebuild.
        If Not IO.File.Exists(Server.MapPath("jciMetasysNodes.js")) Then
            Call WriteMetasysNodes()
        End If

        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Response.Cache.SetExpires(DateTime.Now)

    End Sub

    ''' <summary>
    ''' Rebuild the Metasys Nodes file</summary>
    Private Sub rebuildButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rebuildButton.Click
        Call WriteMetasysNodes()
    End Sub

    ''' <summary>
    ''' Write the Metasys Nodes file</summary>
    ''' <remarks>
    ''' This is THE main method in this application.  It walks the Metasys object tree hosted in one or more
    ''' devices, and renders a javascript file which is consumed by the navigation tree</remarks>
    Public Sub WriteMetasysNodes()
        Dim children() As String
        Dim metasysObject As ObjectInfo
        Dim siteReference As String
        Dim rawValue As String
        Dim numericValue As Double
        Dim localUnit As String
        Dim strName As String
        Dim deviceName As String

        Dim s As FileStream
        Dim sw As StreamWriter

        Dim nodesFileName As String
        Dim errorCode As Integer
        Dim i As Integer
        ' A second request that rebuilds at the same time waits here, then writes the file again.
        Threading.Monitor.Enter(nodesFileLock)
        Try
            ' Each SOAP call is preceded by InitMethodAuthentication for that method and
            ' reference; a nonzero code skips the call.
            errorCode = Me.InitMethodAuthentication("GetDeviceList", String.Empty)
            If errorCode = 0 Then
                errorCode = SoapClient.GetDeviceList(String.Empty, children)


                If errorCode = 0 Then
                    ' The site root comes from the first device's site reference. A Nothing or
                    ' empty list throws here and is handled by the outer Catch.
                    metasysObject = New ObjectInfo(children(0))
                    siteReference = metasysObject.Reference.SiteReference

                    errorCode = Me.InitMethodAuthentication("ReadProperty", siteReference)
                    If errorCode = 0 Then
                        errorCode = SoapClient.ReadProperty(siteReference, "Name", strName, numericValue, localUnit, rawValue)

                        If errorCode = 0 Then
                            nodesFileName = Server.MapPath("jciMetasysNodes.js")

                            ' The tree is written to a ".tmp" file beside it and moved into place only
                            ' once complete, so no request reads a half-written tree.
                            s = New FileStream(nodesFileName & ".tmp", FileMode.Create, FileAccess.Write, FileShare.Read)
                            sw = New StreamWriter(s)
                            sw.WriteLine("// This file was automatically generated by NavigationTree.aspx.vb")
                            sw.WriteLine("")
                            sw.WriteLine("USETEXTLINKS = 1 // replace 1 with 0 for icon only hyperlinks")
                            sw.WriteLine("STARTALLOPEN = 0 // replace 0 with 1 to start with expanded tree")
                            sw.WriteLine("ICONPATH = 'icons/' // change to match folder with .gif icons")
                            sw.WriteLine("")
                            ' The root has an empty label and aux0 is the site node, so devices
                            ' are written at depth 1 and attach to aux0.
                            sw.WriteLine("foldersTree = gFld('', '')")
                            sw.WriteLine("foldersTree.iconSrc = ICONPATH + ""ftv2blank.gif""")
                            sw.WriteLine("foldersTree.iconSrcClosed = ICONPATH + ""ftv2blank.gif""")
                            ' The name is HTML-encoded first and the markup is then
                            ' JavaScript-encoded. Swapping the order would leave quotes unescaped
                            ' inside the single-quoted literal.
                            sw.WriteLine("aux0 = insFld( foldersTree, gFld('" + HttpUtility.JavaScriptStringEncode("<b>" + HttpUtility.HtmlEncode(strName) + "</b>") + "', '" + NodeLink("CommandCentral", siteReference) + "'))")
                            Call Me.SetIcon(sw, 0, "site")
                            If Not (children Is Nothing) Then

                                For i = 0 To UBound(children)
                                    metasysObject = New ObjectInfo(children(i))

                                    ' Trap no-response or other COM exceptions here
                                    errorCode = Me.InitMethodAuthentication("ReadProperty", metasysObject.Reference.ToString)
                                    If errorCode = 0 Then
                                        ' Each device has its own Try, so one failing device does
                                        ' not stop the remaining devices from being written.
                                        Try
                                            errorCode = SoapClient.ReadProperty(metasysObject.Reference.ToString, "Name", deviceName, numericValue, localUnit, rawValue)
                                            ' A failed name read still writes the device, labelled
                                            ' by its index, for example "Device0".
                                            If errorCode <> 0 Then deviceName = "Device" & i.ToString

                                            Call Me.InsertNode(sw, 1, "<i>" & HttpUtility.HtmlEncode(deviceName) & "</i>", TargetPage.CommandCentral, metasysObject.Reference)
                                            Call Me.SetIcon(sw, 1, metasysObject.NodeClassification)

                                            ' Children are written straight after their device, so
                                            ' each auxN in the script refers to the most recent
                                            ' parent at that depth.
                                            Call Me.constructNode(sw, metasysObject.Reference)
                                        Catch e1 As COMException
                                            ' Trap the case where the device is offline or not responsive.  For these
                                            ' cases the standard Metasys Call sequence (ling and all that good stuff
                                            ' takes care of retries all by itself.
                                            If e1.Message.IndexOf("JohnsonControls.MetasysIII.SiteDirector.DeviceNotOnlineException") >= 0 Then

                                                ' Do something about offline nodes here
                                                Call Me.InsertNode(sw, 1, "<i>" & HttpUtility.HtmlEncode(metasysObject.Reference.LastFragment) & " (Offline)</i>", TargetPage.CommandCentral, metasysObject.Reference)
                                                Call Me.SetIcon(sw, 1, metasysObject.NodeClassification)
                                            Else
                                                ' Any other error, such as a device that does not respond, still lists the device.
                                                Call Me.InsertNode(sw, 1, "<i>" & HttpUtility.HtmlEncode(metasysObject.Reference.LastFragment) & " (Not available)</i>", TargetPage.CommandCentral, metasysObject.Reference)
                                                Call Me.SetIcon(sw, 1, metasysObject.NodeClassification)
                                            End If
                                        End Try
                                    End If
                                Next
                            End If
                            sw.Close()
                            If File.Exists(nodesFileName) Then File.Replace(nodesFileName & ".tmp", nodesFileName, Nothing) Else File.Move(nodesFileName & ".tmp", nodesFileName)
                        End If
                    End If
                End If
            End If
        Catch exp As Exception
            ' Finally closes the partly written ".tmp" file; the last complete tree stays, or, where
            ' there is none, Page_Load writes it again.
            Response.Write("A(n)" & exp.ToString & "exception was encountered")
            Response.End()

        Finally
            ' The writer is closed before the stream so its buffered text is flushed to the file.
            If Not sw Is Nothing Then sw.Close()
            sw = Nothing
            If Not s Is Nothing Then s.Close()
            s = Nothing
            Threading.Monitor.Exit(nodesFileLock)
        End Try
    End Sub

    ''' <summary>
    ''' Walk the Metasys object tree from the current reference</summary>
    ''' <param name="metasysFile">The stream writer to which we are writing the js file</param>
    ''' <param name="fqr">The reference of the node whose children are walked</param>
    ''' <remarks>
    ''' Starting with the provided reference, we perform a "GetObjectList" to read
    ''' the child object references, write a node for each of them, and recurse into
    ''' each child until all paths are exhausted</remarks>
    Private Sub constructNode(ByRef metasysFile As StreamWriter, ByRef fqr As FullyQualifiedReference)
        ' Walks depth first. A child is written before its own children, which InsertNode needs so
        ' that aux(depth-1) already exists.
        Dim errorCode As Integer
        Dim children() As String
        Dim metasysObject As ObjectInfo

        Try
            errorCode = Me.InitMethodAuthentication("GetObjectList", fqr.ToString)
            If errorCode = 0 Then
                errorCode = SoapClient.GetObjectList(fqr.ToString, children)
            End If

        Catch
            ' Any failure to list children is treated like having none, so the node stays in the
            ' tree but is not expanded.
            errorCode = -1
        End Try
        If errorCode = 0 Then
            If Not (children Is Nothing) Then
                Dim i As Integer
                Dim objItemReference As String
                Dim objNodeLabel As String
                Dim objFolderDepth As Integer
                For i = 0 To UBound(children)
                    metasysObject = New ObjectInfo(children(i))
                    objItemReference = metasysObject.Reference.ItemReference
                    ' The depth is one more than the number of dot-separated parts. For example
                    ' "a.b" gives 2 parts and depth 3, written as aux3 under aux2.
                    objFolderDepth = objItemReference.Split("."c).Length + 1
                    objNodeLabel = HttpUtility.HtmlEncode(metasysObject.Reference.LastFragment)

                    ' recurse until you get to the last (object) node of the path
                    Dim recurse As Boolean = True
                    ' Classifications are matched case-sensitively against these lower-case
                    ' values. Anything else falls to Case Else.
                    Select Case metasysObject.NodeClassification
                        Case "extension"
                            If ShowExtensions Then
                                Call Me.InsertNode(metasysFile, objFolderDepth, objNodeLabel, TargetPage.CommandCentral, metasysObject.Reference)
                                Call Me.SetIcon(metasysFile, objFolderDepth, "Default")
                            Else
                                ' Hiding an extension also skips everything beneath it.
                                recurse = False
                            End If
                        Case "folder"
                            ' Folders get no SetIcon call and keep whatever icon the tree script
                            ' assigns by default.
                            Call Me.InsertNode(metasysFile, objFolderDepth, objNodeLabel, TargetPage.MultiRead, metasysObject.Reference)
                        Case "integration", "controller"
                            Call Me.InsertNode(metasysFile, objFolderDepth, objNodeLabel, TargetPage.CommandCentral, metasysObject.Reference)
                            Call Me.SetIcon(metasysFile, objFolderDepth, metasysObject.NodeClassification)
                        Case "point", "object"
                            Call Me.InsertNode(metasysFile, objFolderDepth, objNodeLabel, TargetPage.CommandCentral, metasysObject.Reference)
                            Call Me.SetIcon(metasysFile, objFolderDepth, metasysObject.Type)
                        Case Else
                            Call Me.InsertNode(metasysFile, objFolderDepth, objNodeLabel, TargetPage.CommandCentral, metasysObject.Reference)
                            Call Me.SetIcon(metasysFile, objFolderDepth, "Default")
                    End Select
                    ' Recursion ends only where GetObjectList fails or returns Nothing, or at a
                    ' hidden extension.
                    If recurse Then Call Me.constructNode(metasysFile, metasysObject.Reference)
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' add another node to the Javascript tree file</summary>
    ''' <param name="stream">the stream to which the file written onto</param>
    ''' <param name="folderDepth">The depth of the children above which the node will be inserted</param>
    ''' <param name="nodeLabel">The name to be displayed in the node</param>
    ''' <param name="page">The page to which the node links</param>
    ''' <param name="ref">The reference for the current node</param>
    Private Sub InsertNode(ByRef stream As StreamWriter, ByRef folderDepth As Integer, _
        ByRef nodeLabel As String, ByRef page As TargetPage, ByRef ref As FullyQualifiedReference)
        ' A node at depth d is assigned to auxd and attached to aux(d-1). For example, depth 3
        ' writes "aux3 = insFld(aux2, ...)".
        stream.WriteLine("  aux" & folderDepth & " = insFld(aux" & folderDepth - 1 & ", gFld('" & HttpUtility.JavaScriptStringEncode(nodeLabel) & _
            "', '" & NodeLink(page.ToString, ref.ToString) & "'))")
    End Sub

    Private Function NodeLink(ByVal pageName As String, ByVal refText As String) As String
        ' The reference is URL-encoded, apostrophes are forced to %27, and the result is then
        ' JavaScript-encoded, so no raw quote ends the single-quoted link literal.
        Return HttpUtility.JavaScriptStringEncode(pageName & ".aspx?ref=" & Server.UrlEncode(refText).Replace("'", "%27"))
    End Function

    ''' <summary>
    ''' Set the icon for the given node.</summary>
    ''' <param name="stream">The stream to which the js file is written</param>
    ''' <param name="folderDepth">The depth of the node for which you want to set an icon</param>
    ''' <param name="iconName">The name assigned to the image to be used.</param>
    ''' <remarks>
    ''' All icons are stored in the "icons" subdirectory</remarks>
    Private Sub SetIcon(ByRef stream As StreamWriter, ByRef folderDepth As Integer, ByRef iconName As String)
        ' Get rid of keywords not needed for icon rendering
        If iconName.StartsWith("BACnet ") Then iconName = iconName.Replace("BACnet ", String.Empty)
        ' Replace removes every occurrence of the prefix, not just the leading one. For example
        ' "BACnet AI" gives "AI.gif".
        If iconName.StartsWith("Bacnet ") Then iconName = iconName.Replace("Bacnet ", String.Empty)
        If iconName.StartsWith("JCI ") Then iconName = iconName.Replace("JCI ", String.Empty)
        If iconName.StartsWith("Lon ") Then iconName = iconName.Replace("Lon ", String.Empty)
        If iconName.StartsWith("N1 ") Then iconName = iconName.Replace("N1 ", String.Empty)
        If iconName.StartsWith("N2 ") Then iconName = iconName.Replace("N2 ", String.Empty)

        ' MSI and MSO share the MI and MO icons.
        If iconName = "MSI" Then iconName = "MI"
        If iconName = "MSO" Then iconName = "MO"
        Dim gifName As String = iconName & ".gif"
        ' Icon files are checked on disk per node. A missing file falls back to Default.gif rather
        ' than producing a broken image.
        If File.Exists(Server.MapPath("icons/" & gifName)) Then
            stream.WriteLine("aux" & folderDepth & ".iconSrc = ICONPATH + """ & HttpUtility.JavaScriptStringEncode(gifName) & """")
            stream.WriteLine("aux" & folderDepth & ".iconSrcClosed = ICONPATH + """ & HttpUtility.JavaScriptStringEncode(gifName) & """")
        Else
            stream.WriteLine("aux" & folderDepth & ".iconSrc = ICONPATH + ""Default.gif""")
            stream.WriteLine("aux" & folderDepth & ".iconSrcClosed = ICONPATH + ""Default.gif""")
        End If
    End Sub

#End Region ' Class Methods

End Class
