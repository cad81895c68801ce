Imports Xunit

<Collection("sites")>
Public Class FolderTests

    Private ReadOnly sites As SitesFixture

    Public Sub New(ByVal sites As SitesFixture)
        Me.sites = sites
    End Sub

    ''' <summary>
    ''' Each row gives the folder link, the lines typed at the plug-in's prompts (List swaps {code}
    ''' for the fixture's captcha code), and the package name and password expected back. In the
    ''' stealth.to row, "x141y38" is a click 1 pixel right of and 2 pixels above the default
    ''' crosshair point (140, 40), inside the site's 8-pixel tolerance. Only the 3dl.am and
    ''' sceneload.to rows expect the folder's "geheim" password.
    ''' </summary>
    <Theory>
    <InlineData("http://3dl.am/download/Urlaub/", "{code}", "Urlaub", "geheim")>
    <InlineData("http://stealth.to/?id=Urlaub", "x141y38" & vbLf & "{code}", "http://stealth.to/?id=Urlaub", "")>
    <InlineData("http://www.sprezer.com/file/Urlaub", "", "Sprezer Folder", "")>
    <InlineData("http://relink.us/go.php?id=Urlaub", "", "Relink.us Links", "")>
    <InlineData("http://www.ddl-warez.org/detail.php?id=Urlaub", "2k7x", "Urlaub", "")>
    <InlineData("http://www.sceneload.to/download/Urlaub/", "{code}", "Sceneload.to", "geheim")>
    Public Sub TheFolderLinkGivesItsLinks(ByVal link As String, ByVal input As String, ByVal name As String, ByVal password As String)
        Dim run As Manager.ServiceRun = sites.List(link, input)
        Assert.Equal(name, run.PackageName)
        Assert.Equal(password, run.Password)
        ' The file's "Passwort: geheim" line is read as the password rather than as a link, so
        ' both rows' links must come back as exactly the two Holiday links, in that order.
        Assert.Equal(sites.Holiday, run.Links)
    End Sub

    <Fact>
    Public Sub LinkbucksGivesTheLinkItWraps()
        ' The Einzeln folder holds only Holiday(1), so that is the one link expected.
        Dim run As Manager.ServiceRun = sites.List("http://linkbucks.com/link/Einzeln/", "")
        Assert.Equal("Linkbucks.com Link", run.PackageName)
        Assert.Equal({sites.Holiday(1)}, run.Links)
    End Sub

    <Theory>
    <InlineData("http://linkbucks.com/link/Unbekannt/", "", "http://File not found")>
    <InlineData("http://3dl.am/download/Urlaub/", "", "")>
    <InlineData("http://www.sceneload.to/download/Urlaub/", "", "")>
    Public Sub AFolderThatCantBeReadGivesNoLinks(ByVal link As String, ByVal input As String, ByVal expected As String)
        ' The run goes on a task so that a plug-in that never ends fails this test after a minute
        ' instead of hanging the whole run; Wait gives False on the timeout.
        Dim run As Task(Of Manager.ServiceRun) = Task.Run(Function() sites.List(link, input))
        Assert.True(run.Wait(TimeSpan.FromSeconds(60)), "The plug-in still runs after a minute.")
        Assert.Equal(expected, String.Join(" ", run.Result.Links))
    End Sub

End Class
