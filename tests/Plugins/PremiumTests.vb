Imports System.IO
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test and calls Dispose after it, so every test starts with
''' the account settings cleared.
''' </summary>
<Collection("sites")>
Public Class PremiumTests
    Implements IDisposable

    Private ReadOnly sites As SitesFixture

    Public Sub New(ByVal sites As SitesFixture)
        Me.sites = sites
    End Sub

    ''' <summary>
    ''' Premium stores the account under the keys "username" and "passwort" before RunHost. Leaving
    ''' user as Nothing falls back to the fixture's account user, while "" sets an empty user name.
    ''' </summary>
    Private Function Premium(ByVal link As String, ByVal password As String, Optional ByVal user As String = Nothing) As Manager.HostRun
        Dim info As Plugin.Plugin = Manager.FindPlugin(link)
        info.Settings("username") = If(user, sites.Settings.User)
        info.Settings("passwort") = password
        Return Manager.RunHost(info, link, True)
    End Function

    <Theory>
    <InlineData("http://netload.in/dateifilm.avi.htm")>
    <InlineData("http://uploaded.to/file/film.avi")>
    Public Sub ThePremiumAccountGivesTheHostedFile(ByVal link As String)
        ' With the right password, the premium path must still deliver the very bytes of film.avi.
        Dim run As Manager.HostRun = Premium(link, sites.Settings.Password)
        Assert.Equal(sites.Film, File.ReadAllBytes(run.SavedFile))
    End Sub

    <Theory>
    <InlineData("http://netload.in/dateifilm.avi.htm", Plugin.Host.Problems.Unknown, "")>
    <InlineData("http://uploaded.to/file/film.avi", Plugin.Host.Problems.LinkInvalid, "Can't download with Premiumaccount")>
    Public Sub AWrongPasswordGivesNoFile(ByVal link As String, ByVal problem As Plugin.Host.Problems, ByVal lastLog As String)
        Dim run As Manager.HostRun = Premium(link, "falsch")
        Assert.Null(run.SavedFile)
        Assert.Equal(problem, run.Result.Problem)
        Assert.Equal(lastLog, run.Download.Log.Last().Text)
    End Sub

    <Fact>
    Public Sub UploadedWithoutAnAccountDownloadsFree()
        ' With an empty user and password, uploaded.to's plug-in must fall back to a free download
        ' and still save the file.
        Dim run As Manager.HostRun = Premium("http://uploaded.to/file/film.avi", "", "")
        Assert.Equal(Plugin.Host.Type.Free, run.Download.Package.Options.Type)
        Assert.Equal(sites.Film, File.ReadAllBytes(run.SavedFile))
    End Sub

    <Fact>
    Public Sub TheSettingsScreenShowsAndSavesTheAccount()
        Dim info As Plugin.Plugin = Manager.FindPlugin("http://uploaded.to/file/film.avi")
        info.Settings("username") = "kunde"
        info.Settings("passwort") = "geheim"
        Using window As Form = Manager.SettingsWindow(info)
            window.Show()
            ' DoEvents lets the shown form handle its pending messages before its controls are
            ' read.
            Application.DoEvents()
            ' Passing True to Find also searches nested controls, and (0) throws if no control has
            ' that name.
            Dim user As Control = window.Controls.Find("txtUsername", True)(0)
            Assert.Equal("kunde", user.Text)
            Assert.Equal("geheim", window.Controls.Find("txtPasswort", True)(0).Text)
            user.Text = "neukunde"
            ' Single throws unless the form has exactly one Button among its direct child
            ' controls.
            window.Controls.OfType(Of Button)().Single().PerformClick()
        End Using
        ' Only the changed user name is saved; the untouched password keeps its value.
        Assert.Equal("neukunde", info.Settings("username"))
        Assert.Equal("geheim", info.Settings("passwort"))
    End Sub

    ''' <summary>
    ''' This empties the Settings that FindPlugin gives for both premium links, so an account stored
    ''' by one test is not there for the next.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each link As String In {"http://netload.in/dateifilm.avi.htm", "http://uploaded.to/file/film.avi"}
            Manager.FindPlugin(link).Settings.Clear()
        Next
    End Sub

End Class
