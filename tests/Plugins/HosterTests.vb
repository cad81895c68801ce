Imports System.IO
Imports Xunit

<Collection("sites")>
Public Class HosterTests

    Private ReadOnly sites As SitesFixture

    Public Sub New(ByVal sites As SitesFixture)
        Me.sites = sites
    End Sub

    ''' <summary>
    ''' Every row links to the same hosted film.avi. Each run gets the same input, the fixture's
    ''' captcha code and a line break, whether or not the plug-in asks for it.
    ''' </summary>
    <Theory>
    <InlineData("http://www.fast-load.net/index.php?pid=film.avi")>
    <InlineData("http://www.shragle.com/files/film.avi")>
    <InlineData("http://bluehost.to/file/film.avi")>
    <InlineData("http://depositfiles.com/files/film.avi")>
    <InlineData("http://hotfile.com/dl/film.avi/")>
    <InlineData("http://www.shareplace.com/?film.avi/film.avi.html")>
    <InlineData("http://www.filefactory.com/file/film.avi/")>
    <InlineData("http://www.zshare.net/download/film.avi/")>
    <InlineData("http://yourfiles.biz/?d=film.avi")>
    <InlineData("http://netload.in/dateifilm.avi.htm")>
    <InlineData("http://qshare.com/get/film.avi/film.avi.html")>
    <InlineData("http://uploaded.to/file/film.avi")>
    Public Sub TheLinkGivesTheHostedFile(ByVal link As String)
        ' The start time bounds the whole fetch, waits and countdowns included.
        Dim started As Date = Date.Now
        Dim run As Manager.HostRun = sites.Fetch(link, SitesFixture.CaptchaCode & vbLf)
        Assert.Equal("film.avi", run.FileName)
        ' The saved bytes must equal the 40001 random bytes that the fixture wrote (New
        ' Byte(40000) has 40001 elements), so a truncated or altered download fails.
        Assert.Equal(sites.Film, File.ReadAllBytes(run.SavedFile))
        ' The sites' countdowns are a second; the longest wait, shareplace.com's own, is 21 s.
        Assert.InRange((Date.Now - started).TotalSeconds, 0, 60)
    End Sub

    ''' <summary>depositfiles.com's pages in other languages than English garble umlauts.</summary>
    <Fact>
    Public Sub DepositfilesReadsTheNameFromTheEnglishPage()
        ' This writes a second hosted file into the shared folder, where it stays for the other
        ' tests of the collection.
        File.WriteAllBytes(Path.Combine(sites.Settings.Folder, "Übung.avi"), sites.Film)
        Assert.Equal("Übung.avi", sites.Fetch("http://depositfiles.com/files/Übung.avi").FileName)
    End Sub

    ''' <summary>"Offline" where CheckOnline tells it, else the Problem that GetReponse returns.</summary>
    <Theory>
    <InlineData("http://www.fast-load.net/index.php?pid=gone.avi", "Offline")>
    <InlineData("http://www.shragle.com/files/gone.avi", "Offline")>
    <InlineData("http://bluehost.to/file/gone.avi", "Offline")>
    <InlineData("http://depositfiles.com/files/gone.avi", "Offline")>
    <InlineData("http://hotfile.com/dl/gone.avi/", "NoServer")>
    <InlineData("http://www.shareplace.com/?gone.avi/gone.avi.html", "FileNotFound")>
    <InlineData("http://www.filefactory.com/file/gone.avi/", "Offline")>
    <InlineData("http://www.zshare.net/download/gone.avi/", "Offline")>
    <InlineData("http://yourfiles.biz/?d=gone.avi", "Offline")>
    <InlineData("http://netload.in/dateigone.avi.htm", "Offline")>
    <InlineData("http://qshare.com/get/gone.avi/gone.avi.html", "Offline")>
    <InlineData("http://uploaded.to/file/gone.avi", "Offline")>
    Public Sub AMissingFileEndsInThePluginsNotFoundResult(ByVal link As String, ByVal expected As String)
        ' No input is typed, so a plug-in that stops at a prompt reads an empty input.
        Dim run As Manager.HostRun = sites.Fetch(link)
        ' An offline check gives "Offline"; otherwise the enum name of the result's problem is
        ' compared, which is NoServer for hotfile.com and FileNotFound for shareplace.com.
        Assert.Equal(expected, If(run.Online, run.Result.Problem.ToString(), "Offline"))
        Assert.Null(run.SavedFile)
    End Sub

    ''' <summary>A wrong code is the site's answer; no code (an empty line) is the plug-in's own.</summary>
    <Theory>
    <InlineData("http://www.fast-load.net/index.php?pid=film.avi", "wrong", Plugin.Host.Problems.WrongCaptchaCode)>
    <InlineData("http://www.fast-load.net/index.php?pid=film.avi", "", Plugin.Host.Problems.WrongCaptchaCode)>
    <InlineData("http://netload.in/dateifilm.avi.htm", "wrong", Plugin.Host.Problems.SolveCaptcha)>
    <InlineData("http://netload.in/dateifilm.avi.htm", "", Plugin.Host.Problems.SolveCaptcha)>
    Public Sub AWrongOrMissingCaptchaCodeGivesNoFile(ByVal link As String, ByVal code As String, ByVal expected As Plugin.Host.Problems)
        ' An empty code still types a line break. fast-load.net must end in WrongCaptchaCode, and
        ' netload.in in SolveCaptcha, for both a wrong and an empty code.
        Dim run As Manager.HostRun = sites.Fetch(link, code & vbLf)
        Assert.Equal(expected, run.Result.Problem)
        Assert.Null(run.SavedFile)
    End Sub

End Class
