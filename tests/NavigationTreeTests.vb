Imports System.IO
Imports Xunit

''' <summary>
''' The tree job on stubs/site.xml. Both tests change the one jciMetasysNodes.js of the site root
''' (SITE_ROOT), so they stay in one class, which runs them one after another.</summary>
Public Class NavigationTreeTests

    ''' <summary>
    ''' SITE_ROOT must be set, since Path.Combine throws on a null path.
    ''' </summary>
    Private ReadOnly nodesFile As String = Path.Combine(Environment.GetEnvironmentVariable("SITE_ROOT"), "jciMetasysNodes.js")

    <Fact>
    Public Sub TheFirstLoadWritesTheSiteTree()
        Dim session As SiteSession = SiteSession.SignedIn()
        ' Deleting the file makes this load of the tree page write it again.
        File.Delete(nodesFile)
        Assert.Contains("<script src=""jciMetasysNodes.js""></script>", session.GetPage("NavigationTree.aspx"))
        Dim nodes As String = session.GetPage("jciMetasysNodes.js")
        Assert.Contains("aux0 = insFld( foldersTree, gFld('\u003cb\u003eSample Site\u003c/b\u003e', 'CommandCentral.aspx?ref=SITE1%3aSITE1%2f%24site'))", nodes)
        Assert.Contains("aux1 = insFld(aux0, gFld('\u003ci\u003eMain Engine\u003c/i\u003e', 'CommandCentral.aspx?ref=SITE1%3aNAE1'))", nodes)
        Assert.Contains("aux1 = insFld(aux0, gFld('\u003ci\u003eNAE2 (Offline)\u003c/i\u003e', 'CommandCentral.aspx?ref=SITE1%3aNAE2'))", nodes)
        Dim folder As Integer = nodes.IndexOf("aux2 = insFld(aux1, gFld('Floor1', 'MultiRead.aspx?ref=SITE1%3aNAE1%2fFloor1'))")
        Dim point As Integer = nodes.IndexOf("aux3 = insFld(aux2, gFld('ZN-T', 'CommandCentral.aspx?ref=SITE1%3aNAE1%2fFloor1.ZN-T'))")
        ' The folder must come after its device and before its own point, because each auxN line
        ' inserts into the node made by the aux line one level up.
        Assert.InRange(folder, nodes.IndexOf("Main Engine"), point)
        Assert.DoesNotContain("Alarm", nodes)
    End Sub

    <Fact>
    Public Sub TheRebuildButtonWritesTheFileAgain()
        Dim session As SiteSession = SiteSession.SignedIn()
        session.GetPage("NavigationTree.aspx")
        File.WriteAllText(nodesFile, "// stale")
        session.GetPage("NavigationTree.aspx")
        ' An existing file is served as it is on later loads, and only the rebuild button rewrites
        ' it.
        Assert.Equal("// stale", File.ReadAllText(nodesFile))
        session.Post("rebuildButton", "Rebuild tree")
        Assert.Contains("foldersTree = gFld('', '')", File.ReadAllText(nodesFile))
    End Sub

End Class
