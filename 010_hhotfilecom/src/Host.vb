' Downloads a file from hotfile.com by scraping its pages. GetReponse loads the link page and
' checks it for a wait timer or an ongoing download. It then copies the hidden fields of the
' download form, sleeps for the page's wait time plus five seconds, and posts the form. Finally it
' follows the "Click here to download" link and returns that response in the Result. ParseFileName
' reads the file name from the same kind of page, and the other overrides return fixed values.
Imports System.Drawing
Imports System.Text.RegularExpressions
Imports Plugin
Imports System.IO
<System.Serializable()> _
Public Class Host
    Inherits Plugin.Host

    Private _logedin As Boolean = False

    ''' <summary>
    ''' The integer 1 is implicitly converted to the String return type; the -1 below is converted
    ''' the same way.
    ''' </summary>
    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return -1
        End Get
    End Property

    Public Property Logedin() As Boolean
        Get
            Return _logedin
        End Get
        Set(ByVal value As Boolean)
            _logedin = value
        End Set
    End Property

    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim r As New Plugin.Host.Result

        ' Failure paths below replace this with NoServer or LimitReached before returning.
        r.Problem = Host.Problems.PluginError

        Dim found As Match
        Dim values As Specialized.NameValueCollection
        Dim page As Http.Result
        Dim url As String = ""
        ' Holds minutes while the timer script is read, and later holds seconds taken from the
        ' form's wait field.
        Dim wait As String = "0"
        dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Info))

        'first request
        page = Http.SendMore(dl.Url.DecryptSecureString(), "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        If page.Failure = True Then
            r.Problem = Host.Problems.NoServer
            Return r
        End If

        ' Each timer number is in milliseconds and is divided by 60000 to give minutes, and the
        ' last match that is not 60000 wins. For example, 150000 gives "2.5", which Math.Round
        ' turns into 2 under banker's rounding. If every match equals 60000, wait stays "0".
        If System.Text.RegularExpressions.Regex.IsMatch(page.Html, ">starthtimer\(\)") Then
            Dim timerRegex As Regex = New Regex("timerend=d\.getTime\(\)\+(\d+)", RegexOptions.None)
            Dim matches As MatchCollection = timerRegex.Matches(page.Html)
            For Each timerMatch As Object In matches
                If Not timerMatch.Groups(1).Value = 60000 Then
                    wait = timerMatch.Groups(1).Value / 60000
                End If

            Next
            wait = Math.Round(Double.Parse(wait))
            ' DownloadAt is stored in ticks, so the next attempt is scheduled for now plus the
            ' rounded minutes.
            dl.Host.DownloadAt = DateTime.Now.AddMinutes(wait).Ticks
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.LimitReached, String.Format("{0} {1} min.", wait, Info.Language.Text("waitMinutes"))))

            r.Problem = Host.Problems.LimitReached
            Return r
        ElseIf System.Text.RegularExpressions.Regex.IsMatch(page.Html, "You are currently downloading") Then
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Queue, "You are currently downloading a file", Color.IndianRed))
            r.Problem = Host.Problems.LimitReached
            Return r
        End If

        ' get linksection
        found = Regex.Match(page.Html, "action=""(/dl/[^\""]+)"" m")
        If Not found.Success Then
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Queue, "Download not found / File deleted", Color.IndianRed))
            r.Problem = Host.Problems.NoServer
            Return r
        End If

        url = "http://hotfile.com" & found.Groups(1).Captures(0).Value
        values = New Specialized.NameValueCollection()
        values.Add("action", "capt")

        found = Regex.Match(page.Html, "name=tm value=([^\>]+)>")
        values.Add("tm", found.Groups(1).Captures(0).Value)

        found = Regex.Match(page.Html, "name=tmhash value=([^\>]+)")
        values.Add("tmhash", found.Groups(1).Captures(0).Value)

        ' The wait field is in seconds, and the same value is posted back, shown in the status and
        ' used for the sleep.
        found = Regex.Match(page.Html, "name=wait value=([^\>]+)")
        wait = found.Groups(1).Captures(0).Value
        values.Add("wait", found.Groups(1).Captures(0).Value)

        found = Regex.Match(page.Html, "name=waithash value=([^\>]+)")
        values.Add("waithash", found.Groups(1).Captures(0).Value)



        dl.Status.Start = DateTime.Now
        dl.Status.WaitTo = DateTime.Now.AddSeconds(Double.Parse(wait))
        dl.Log.Add(New LogEntry(Log.Satus.Queue, "Wait " & wait & " seconds"))


        ' Blocks the calling thread. The string is implicitly converted to a number, so "30" gives
        ' (30 + 5) * 1000 = 35000 ms.
        Threading.Thread.Sleep((wait + 5) * 1000)


        page = Http.SendMore(url, Http.Parameter(values), Http.HTTPMethod.POST, "", "", False, True, dl.Cookie, True)

        ' The href of the "Click here to download" anchor is the direct file link. If the posted
        ' page lacks it, the call ends with NoServer.
        found = Regex.Match(page.Html, "<a href=""([^\""]+)"">Click here to download</a>")
        If Not found.Success Then
            r.Problem = Host.Problems.NoServer
            Return r
        End If
        url = found.Groups(1).Captures(0).Value

        page = Http.SendMore(url, "", Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)

        If page.Failure = True Then
            r.Problem = Host.Problems.NoServer
            Return r
        End If

        ' An HTML content type means a page came back instead of the file. Its body is read and
        ' checked for the same timer and active-download messages as the first page, and any other
        ' HTML ends as NoServer.
        If page.Response.ContentType.StartsWith("text/html") Then
            Dim reader As New IO.StreamReader(page.Response.GetResponseStream)
            page.Html = reader.ReadToEnd
            reader.Close()
            If System.Text.RegularExpressions.Regex.IsMatch(page.Html, ">starthtimer\(\)") Then
                Dim timerRegex As Regex = New Regex("timerend=d\.getTime\(\)\+(\d+)", RegexOptions.None)
                Dim matches As MatchCollection = timerRegex.Matches(page.Html)
                For Each timerMatch As Object In matches
                    If Not timerMatch.Groups(1).Value = 60000 Then
                        wait = timerMatch.Groups(1).Value / 60000
                    End If

                Next
                wait = Math.Round(Double.Parse(wait))
                dl.Host.DownloadAt = DateTime.Now.AddMinutes(wait).Ticks
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Queue, String.Format("{0} {1} min.", wait, Info.Language.Text("waitMinutes"))))

                r.Problem = Host.Problems.LimitReached
                Return r
            ElseIf System.Text.RegularExpressions.Regex.IsMatch(page.Html, "You are currently downloading") Then
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Queue, "You are currently downloading a file"))
                r.Problem = Host.Problems.LimitReached
                Return r
            End If
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Queue, "Unknown error", Color.IndianRed))

            r.Problem = Host.Problems.NoServer
            Return r
        End If

        ' A non-HTML response is returned unread, so the caller can stream the file.
        r.Response = page.Response

        Return r
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return True
    End Function

    Public Overrides Sub Login(ByVal dl As Plugin.Download)

    End Sub

    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function

    ''' <summary>
    ''' Takes the text after "&gt;Downloading " (13 characters) up to " (". For example,
    ''' "&gt;Downloading movie.avi (700 MB)" gives "movie.avi", which is also written back through
    ''' the ByRef url. If the marker is missing, or any exception occurs, the url is returned as it
    ''' came in.
    ''' </summary>
    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim filename As String = url
        Try
            Dim values As String

            Dim page As Http.Result = Http.SendMoreTimes(url, "", Http.HTTPMethod.POST, "", "", False, True, Nothing, True)
            If Not page.Html.Contains(">Downloading ") Then Return filename
            values = page.Html.Substring((page.Html.IndexOf(">Downloading ") + 13))
            filename = values.Substring(0, values.IndexOf(" ("))
            url = filename
        Catch ex As Exception
            filename = url
        End Try
        Return filename

    End Function

End Class
