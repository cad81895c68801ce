' The example host: does the download manager's part for the plug-ins beside it.
' Run [--premium USER PASSWORD] [--settings] LINK
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The plugins field is this module's only shared state: LoadPlugins fills it once, and FindPlugin,
''' IsHoster and the Run functions all work from those same plug-in instances.
''' </summary>
Public Module Manager

    ''' <summary>What a file hoster's plug-in made of a link.</summary>
    Public Class HostRun
        Public Download As Plugin.Download
        Public FileName As String
        ''' <summary>
        ''' False means CheckOnline said offline, and RunHost returned at once, so Result stays at
        ''' its default and SavedFile stays Nothing.
        ''' </summary>
        Public Online As Boolean
        Public Result As Plugin.Host.Result
        ''' <summary>The path of the saved file; Nothing when no file came.</summary>
        Public SavedFile As String
    End Class

    ''' <summary>What a link-folder plug-in made of a folder link.</summary>
    Public Class ServiceRun
        Public PackageName As String
        Public Password As String = ""
        ''' <summary>
        ''' Holds only the ids that resolved to a link; Main takes an empty list as a failed run.
        ''' </summary>
        Public Links As New List(Of String)
    End Class

    ''' <summary>
    ''' Nothing until the first LoadPlugins call; after that the same list is returned, so DLLs
    ''' added later are not seen.
    ''' </summary>
    Private plugins As List(Of Plugin.Plugin)

    ''' <summary>
    ''' Exit codes are 0 for success, 1 for any failure and 2 for bad arguments; for example
    ''' "--premium a b --settings LINK" gives user a, password b, the settings flag, and LINK as the
    ''' one argument left.
    ''' </summary>
    Public Function Main(ByVal args As String()) As Integer
        Dim user As String = Nothing, password As String = Nothing
        Dim rest As New List(Of String)(args)
        ' --premium counts only as the first three arguments; anywhere else it stays in rest, the
        ' count is no longer 1, and the usage line is printed.
        If rest.Count >= 3 AndAlso rest(0) = "--premium" Then
            user = rest(1)
            password = rest(2)
            rest.RemoveRange(0, 3)
        End If
        ' Remove takes out only the first "--settings", so a second one leaves two items and gives
        ' the usage line.
        Dim settings As Boolean = rest.Remove("--settings")
        If rest.Count <> 1 Then
            Console.WriteLine("Usage: Run [--premium USER PASSWORD] [--settings] LINK")
            Return 2
        End If

        Directory.CreateDirectory("log")
        Dim info As Plugin.Plugin = FindPlugin(rest(0))
        If info Is Nothing Then
            Console.WriteLine("No plug-in takes " & rest(0))
            Return 1
        End If
        Console.WriteLine("Plug-in: " & info.Name)
        If user IsNot Nothing Then
            ' The account goes into the plug-in's Settings before either the settings page or the
            ' download, so both see it under the same two keys.
            info.Settings("username") = user
            info.Settings("passwort") = password
        End If
        If settings Then Return EditSettings(info)
        Try
            ' A plug-in whose assembly has no Host class is run as a link folder; if it has no
            ' Service class either, NewPart throws and the Catch below returns 1.
            If IsHoster(info) Then
                Return If(RunHost(info, rest(0), user IsNot Nothing).SavedFile Is Nothing, 1, 0)
            End If
            Return If(RunService(info, rest(0)).Links.Count = 0, 1, 0)
        Catch ex As Exception
            Console.WriteLine("Download failed, the plug-in threw " & ex.GetType().Name & ": " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>An instance of each plug-in's Info in the assemblies beside this program.</summary>
    Public Function LoadPlugins() As List(Of Plugin.Plugin)
        ' Returns the cached list, even an empty one, without scanning again.
        If plugins IsNot Nothing Then Return plugins
        plugins = New List(Of Plugin.Plugin)
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim files As String() = Directory.GetFiles(folder, "*.dll")
        ' An ordinal sort fixes the plug-in order, so the first match in FindPlugin does not
        ' depend on how the file system lists the DLLs.
        Array.Sort(files, StringComparer.Ordinal)
        For Each file As String In files
            Dim info As Type
            Try
                ' A DLL that can't be loaded, or whose types can't be read, is skipped; a DLL with
                ' no Plugin class gives Nothing and adds nothing.
                info = PartType(Assembly.LoadFrom(file), GetType(Plugin.Plugin))
            Catch ex As Exception
                Continue For
            End Try
            ' Each assembly gives at most one plug-in, because PartType returns only the first
            ' matching class.
            If info IsNot Nothing Then plugins.Add(CType(Activator.CreateInstance(info), Plugin.Plugin))
        Next
        Return plugins
    End Function

    ''' <summary>The plug-in one of whose Search patterns matches the link, or Nothing.</summary>
    Public Function FindPlugin(ByVal link As String) As Plugin.Plugin
        ' The first match wins, by file order and then by pattern order; Regex.IsMatch is not
        ' anchored, so a pattern may match anywhere in the link.
        For Each info As Plugin.Plugin In LoadPlugins()
            For Each pattern As String In info.Search
                If Regex.IsMatch(link, pattern) Then Return info
            Next
        Next
        Return Nothing
    End Function

    Public Function IsHoster(ByVal info As Plugin.Plugin) As Boolean
        ' The check is made on the whole assembly, not on the Info class itself.
        Return PartType(info.GetType().Assembly, GetType(Plugin.Host)) IsNot Nothing
    End Function

    ''' <summary>The assembly's class that derives from baseType, or Nothing.</summary>
    Private Function PartType(ByVal plugin As Assembly, ByVal baseType As Type) As Type
        For Each t As Type In plugin.GetTypes()
            ' IsSubclassOf leaves out baseType itself; when several classes match, the one
            ' GetTypes lists first is taken.
            If t.IsSubclassOf(baseType) AndAlso Not t.IsAbstract Then Return t
        Next
        Return Nothing
    End Function

    ''' <summary>A new instance of the plug-in's Host or Service.</summary>
    Private Function NewPart(Of T)(ByVal info As Plugin.Plugin) As T
        ' When the assembly has no such class, CreateInstance gets Nothing and throws, and so does
        ' a class without a public parameterless constructor.
        Return CType(Activator.CreateInstance(PartType(info.GetType().Assembly, GetType(T))), T)
    End Function

    ''' <summary>A file hoster's steps: the name, the online check, the login and the download, saved in the working folder.</summary>
    ''' <param name="premium">Whether the download is a premium one, with the account in the plug-in's Settings.</param>
    Public Function RunHost(ByVal info As Plugin.Plugin, ByVal link As String, Optional ByVal premium As Boolean = False) As HostRun
        Dim host As Plugin.Host = NewPart(Of Plugin.Host)(info)
        ' Info is set before any other call, so the host can read the account from info.Settings.
        host.Info = info
        ' The one cookie container is passed through every step, so the session from the online
        ' check and the login is still there for the download.
        Dim dl As New Plugin.Download With {.Cookie = New Net.CookieContainer, .Host = host}
        Dim run As New HostRun With {.Download = dl}
        If premium Then dl.Package.Options.Type = Plugin.Host.Type.Premium
        Try
            ' ParseUrl and ParseFileName take the link ByRef and may change it; each gets a fresh
            ' copy, so the file name comes from the original link and not from what ParseUrl left
            ' behind.
            Dim copy As String = link
            dl.Url = host.ParseUrl(copy)
            copy = link
            run.FileName = host.ParseFileName(copy)
            Console.WriteLine("File name: " & run.FileName)
            run.Online = host.CheckOnline(dl)
            If Not run.Online Then
                Console.WriteLine("The file is offline.")
                Return run
            End If
            ' Called on every run, free ones too; a hoster with no override does nothing here.
            host.Login(dl)
            run.Result = host.GetReponse(dl)
            If run.Result.Response Is Nothing Then
                Console.WriteLine("Download failed: " & run.Result.Problem.ToString())
                ' DownloadAt is in ticks, and 0 means it was never set.
                If host.DownloadAt <> 0 Then Console.WriteLine("Download again at " & New Date(host.DownloadAt).ToString())
                ' Comparing with Nothing compares with the default Date, so the line is printed
                ' only when the plug-in set a wait.
                If dl.Status.WaitTo <> Nothing Then Console.WriteLine("Waited until " & dl.Status.WaitTo.ToString())
                Return run
            End If
            run.SavedFile = Save(run.Result.Response, run.FileName)
            Console.WriteLine("Saved " & run.SavedFile & " (" & New FileInfo(run.SavedFile).Length & " bytes)")
            Return run
        Finally
            ' Runs on every path, an exception included, so the log is printed before Main reports
            ' the error.
            PrintLog(dl)
        End Try
    End Function

    Private Function Save(ByVal response As Net.HttpWebResponse, ByVal name As String) As String
        ' Each invalid character becomes "_": "a/b.zip" gives "a_b.zip". The file is written to
        ' the working folder, and File.Create overwrites one of the same name.
        Dim file As String = String.Join("_", name.Split(Path.GetInvalidFileNameChars()))
        ' A name made only of invalid characters gives underscores, not "", so this case covers
        ' only an empty name.
        If file = "" Then file = "download"
        Using input As Stream = response.GetResponseStream(), output As FileStream = IO.File.Create(file)
            input.CopyTo(output)
        End Using
        response.Close()
        Return file
    End Function

    Private Sub PrintLog(ByVal dl As Plugin.Download)
        For Each entry As Plugin.LogEntry In dl.Log
            Console.WriteLine("  log: " & entry.Status.ToString() & If(entry.Text = "", "", " - " & entry.Text))
        Next
    End Sub

    ''' <summary>The plug-in's page in the manager's options, inside a window with an OK button that saves it; Nothing where the plug-in has none.</summary>
    Public Function SettingsWindow(ByVal info As Plugin.Plugin) As Form
        Dim page As Form = Nothing
        For Each t As Type In info.GetType().Assembly.GetTypes()
            ' The loop does not stop at a match, so the last settings class that GetTypes lists
            ' wins; it must be a Form, or CType throws.
            If GetType(Plugin.PluginInterface.ISettings).IsAssignableFrom(t) AndAlso Not t.IsAbstract Then page = CType(Activator.CreateInstance(t), Form)
        Next
        If page Is Nothing Then Return Nothing
        ' This late-bound call sets a member named info on the page and throws if the page has no
        ' such member.
        CObj(page).info = info
        ' A form must stop being top-level before it can be added to another form as a control,
        ' and it must be made visible by hand to show inside that form.
        page.TopLevel = False
        page.Visible = True
        ' The 40 extra pixels under the page hold the OK button, which sits 8 pixels below the
        ' page and 90 pixels in from its right edge.
        Dim window As New Form With {.Text = info.Name, .ClientSize = New Drawing.Size(page.Width, page.Height + 40), .FormBorderStyle = FormBorderStyle.FixedDialog}
        Dim ok As New Button With {.Text = "OK", .Location = New Drawing.Point(page.Width - 90, page.Height + 8)}
        AddHandler ok.Click,
            Sub(sender As Object, e As EventArgs)
                ' Settings are saved only through OK; any other way of closing leaves DialogResult
                ' other than OK, and EditSettings returns 1.
                CType(page, Plugin.PluginInterface.ISettings).Save()
                window.DialogResult = DialogResult.OK
                window.Close()
            End Sub
        window.Controls.Add(page)
        window.Controls.Add(ok)
        window.AcceptButton = ok
        Return window
    End Function

    Private Function EditSettings(ByVal info As Plugin.Plugin) As Integer
        Dim window As Form = SettingsWindow(info)
        If window Is Nothing Then
            Console.WriteLine(info.Name & " has no settings.")
            Return 1
        End If
        ' Shown modeless: a modal window would disable the page, which is a form of its own.
        Application.Run(window)
        If window.DialogResult <> DialogResult.OK Then Return 1
        ' This shows what the page stored; with --premium, the page opened with the values set in
        ' Main.
        Console.WriteLine("username: " & info.Settings("username"))
        Console.WriteLine("passwort: " & info.Settings("passwort"))
        Return 0
    End Function

    ''' <summary>A link folder's steps: the package name, the folder's ids, and each id made a link on a BackgroundWorker.</summary>
    Public Function RunService(ByVal info As Plugin.Plugin, ByVal link As String) As ServiceRun
        Dim service As Plugin.Service = NewPart(Of Plugin.Service)(info)
        service.Info = info
        ' Url and Info must be set before parse, which collects Id and Options from them.
        service.Url = link
        Dim run As New ServiceRun
        run.PackageName = service.ParsePackageName(link)
        Console.WriteLine("Package: " & run.PackageName)
        service.parse()
        ' Read after parse, because parse is what fills the options.
        run.Password = service.Options.Passwort
        If run.Password <> "" Then Console.WriteLine("Password: " & run.Password)
        ' Ids are resolved one at a time, in list order; an id that gives no link is skipped.
        For Each id As String In service.Id
            Dim target As String = Resolve(service, id)
            If target Is Nothing Then Continue For
            run.Links.Add(target)
            Console.WriteLine("Link: " & target)
        Next
        If run.Links.Count = 0 Then Console.WriteLine("No links found.")
        Return run
    End Function

    ''' <summary>
    ''' Runs the plug-in's ermittle_thread on a BackgroundWorker with the id as its argument and
    ''' blocks until it completes; a console program has no synchronization context, so the
    ''' completed handler runs on a pool thread and can set done while this thread waits.
    ''' </summary>
    Private Function Resolve(ByVal service As Plugin.Service, ByVal id As String) As String
        Dim target As Object = Nothing
        Dim done As New ManualResetEventSlim
        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, AddressOf service.ermittle_thread
        AddHandler worker.RunWorkerCompleted,
            Sub(sender As Object, e As RunWorkerCompletedEventArgs)
                ' A plug-in error is printed and gives Nothing, so one bad id does not end the
                ' whole folder.
                If e.Error IsNot Nothing Then
                    Console.WriteLine("Plug-in error: " & e.Error.Message)
                Else
                    ' This is read only when Error is Nothing, because reading Result after an
                    ' error throws.
                    target = e.Result
                End If
                done.Set()
            End Sub
        worker.RunWorkerAsync(id)
        done.Wait()
        ' CStr turns a missing result into Nothing, which RunService skips.
        Return CStr(target)
    End Function

End Module
