Imports System.IO
Imports System.Net
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The sites' stand-in, started in this process on a free port for a folder of files
''' that the fixture writes, with the runtime's proxy pointed at it; the plug-ins run in a work folder.</summary>
Public Class SitesFixture
    Implements IDisposable

    Public Const CaptchaCode As String = "x7k2"
    Public ReadOnly Settings As New Sites.Settings With {.Port = 0, .CaptchaCode = CaptchaCode}
    Public ReadOnly Server As Sites.Server
    Public ReadOnly Film As Byte() = New Byte(40000) {}
    ''' <summary>The links of the folder Urlaub; Einzeln holds the second alone.</summary>
    Public ReadOnly Holiday As String() = {"http://rapidshare.com/files/1/urlaub.part1.rar", "http://uploaded.to/file/urlaub.part2.rar"}

    Public Sub New()
        Dim root As String = Path.Combine(Path.GetTempPath(), "plugin-tests-" & Guid.NewGuid().ToString("N"))
        Settings.Folder = Path.Combine(root, "hosted")
        Directory.CreateDirectory(Settings.Folder)
        Call New Random(7).NextBytes(Film)
        File.WriteAllBytes(Path.Combine(Settings.Folder, "film.avi"), Film)
        File.WriteAllLines(Path.Combine(Settings.Folder, "Urlaub"), {"Passwort: geheim", Holiday(0), Holiday(1)})
        File.WriteAllLines(Path.Combine(Settings.Folder, "Einzeln"), {Holiday(1)})
        Directory.CreateDirectory(Path.Combine(root, "work", "log"))
        Directory.SetCurrentDirectory(Path.Combine(root, "work"))
        Server = New Sites.Server(Settings)
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
    End Sub

    ''' <summary>The example's run of a hoster's link, with the input typed at its prompts.</summary>
    Public Function Fetch(ByVal link As String, Optional ByVal input As String = "") As Manager.HostRun
        Console.SetIn(New StringReader(input))
        Return Manager.RunHost(Manager.FindPlugin(link), link)
    End Function

    ''' <summary>The example's run of a folder link; {code} in the input stands for the captcha code.</summary>
    Public Function List(ByVal link As String, ByVal input As String) As Manager.ServiceRun
        Console.SetIn(New StringReader(input.Replace("{code}", CaptchaCode)))
        Return Manager.RunService(Manager.FindPlugin(link), link)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
    End Sub
End Class

<CollectionDefinition("sites")>
Public Class SitesCollection
    Implements ICollectionFixture(Of SitesFixture)
End Class
