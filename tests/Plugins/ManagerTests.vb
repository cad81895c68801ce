Imports System.IO
Imports Xunit

Public Class ManagerTests

    ''' <summary>
    ''' Each row pairs a link with the Name expected from FindPlugin, spelt as the plug-in gives it
    ''' (such as "3.dl.am" or "Stealth.to"). The ids ("abc", "4711", "42") need not be hosted, since
    ''' only the choice of plug-in is checked.
    ''' </summary>
    <Theory>
    <InlineData("http://www.fast-load.net/index.php?pid=4711", "fast-load.net")>
    <InlineData("http://3dl.am/download/42/", "3.dl.am")>
    <InlineData("http://www.shragle.com/files/abc/film.avi", "shragle.com")>
    <InlineData("http://bluehost.to/dl=abc", "bluehost.to")>
    <InlineData("http://linkbucks.com/link/abc", "linkbucks.com")>
    <InlineData("http://stealth.to/?id=abc", "Stealth.to")>
    <InlineData("http://www.sprezer.com/file-abc", "sprezer.com")>
    <InlineData("http://relink.us/go.php?id=abc", "relink.us")>
    <InlineData("http://depositfiles.com/files/abc", "depositfiles.com")>
    <InlineData("http://hotfile.com/dl/abc/film.avi.html", "hotfile.com")>
    <InlineData("http://www.shareplace.com/?abc/film.avi.html", "shareplace.com")>
    <InlineData("http://www.filefactory.com/file/abc/", "filefactory.com")>
    <InlineData("http://www.zshare.net/download/abc/", "zshare.net")>
    <InlineData("http://www.ddl-warez.org/detail.php?id=abc", "ddl-warez.org")>
    <InlineData("http://www.sceneload.to/download/abc/", "Sceneload.to")>
    <InlineData("http://yourfiles.biz/?d=abc", "yourfiles.biz")>
    <InlineData("http://netload.in/dateiabc.htm", "netload.in")>
    <InlineData("http://qshare.com/get/abc/film.avi.html", "qshare.com")>
    <InlineData("http://uploaded.to/file/abc", "uploaded.to")>
    Public Sub TheLinkPicksItsPlugin(ByVal link As String, ByVal name As String)
        Assert.Equal(name, Manager.FindPlugin(link).Name)
    End Sub

    <Fact>
    Public Sub ALinkThatNoPluginTakesIsReported()
        Dim output As New StringWriter
        ' SetOut redirects standard output for the whole process and the test never restores it,
        ' so later output in this process also lands in this writer.
        Console.SetOut(output)
        ' Main must return 1 for a link that no plug-in takes and print the link in its message.
        Assert.Equal(1, Manager.Main(New String() {"http://example.org/file.zip"}))
        Assert.Contains("No plug-in takes http://example.org/file.zip", output.ToString())
    End Sub

End Class
