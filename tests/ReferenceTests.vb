Imports Xunit

''' <summary>The rules of FullyQualifiedReference and ObjectInfo that every page rests on.</summary>
Public Class ReferenceTests

    <Fact>
    Public Sub ParsesAndFormatsAReference()
        ' Only the first slash splits the hosts from the item, and later slashes stay in
        ' ItemReference.
        Dim fqr As FullyQualifiedReference = FullyQualifiedReference.Parse("S:D/Folder/AV1")
        Assert.Equal("S", fqr.SiteServerHostName)
        Assert.Equal("D", fqr.DeviceHostname)
        Assert.Equal("Folder/AV1", fqr.ItemReference)
        Assert.Equal("S:D/Folder/AV1", fqr.ToString())
        Assert.Equal("S:D", FullyQualifiedReference.Parse("S:D").ToString())
        ' Parsing Nothing yields an empty reference rather than throwing.
        Assert.Equal("", FullyQualifiedReference.Parse(Nothing).ToString())
    End Sub

    <Theory>
    <InlineData("S:")>
    <InlineData(":D")>
    <InlineData("SD/Folder")>
    Public Sub RejectsAReferenceWithoutBothHosts(ByVal text As String)
        ' Each case lacks a host on one side of the colon, or lacks the colon itself.
        Assert.Throws(Of FormatException)(Function() FullyQualifiedReference.Parse(text))
    End Sub

    <Theory>
    <InlineData("S:D", "D")>
    <InlineData("S:D/Folder/AV1", "AV1")>
    <InlineData("S:D/Folder.AV1", "AV1")>
    Public Sub LastFragmentIsTheLastPart(ByVal text As String, ByVal expected As String)
        ' Both slash and dot separate fragments, and a reference with no item falls back to the
        ' device host.
        Assert.Equal(expected, FullyQualifiedReference.Parse(text).LastFragment)
    End Sub

    <Fact>
    Public Sub SiteAndDeviceReferencesComeFromTheHosts()
        Dim fqr As FullyQualifiedReference = FullyQualifiedReference.Parse("S:D/Folder.AV1")
        ' The site reference reuses the site host as its device host, with item $site, which is
        ' the form the site answers at.
        Assert.Equal("S:S/$site", fqr.SiteReference)
        Assert.Equal("S:D", fqr.DeviceReference)
    End Sub

    <Fact>
    Public Sub ObjectInfoSplitsAnEntry()
        Dim info As ObjectInfo = ObjectInfo.Parse("S:D/Floor1.AV1,point,BACnet AV")
        Assert.Equal("S:D/Floor1.AV1", info.Reference.ToString())
        Assert.Equal("point", info.NodeClassification)
        Assert.Equal("BACnet AV", info.Type)
        ' An entry with fewer than three comma-separated fields is expected to fail on indexing,
        ' not with a format error.
        Assert.Throws(Of IndexOutOfRangeException)(Function() ObjectInfo.Parse("S:D,device"))
    End Sub

End Class
