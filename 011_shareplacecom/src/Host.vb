' Fetches a file from shareplace.com in two requests. GetReponse loads the decrypted url, checks
' the page for not-found and session-limit messages, and takes the direct link from the last
' ".location=" assignment. It then waits 21 seconds and requests that link with the page as
' referer and the download's cookie. Failures come back in the Result's Problem, with DownloadAt
' set in ticks when a retry must wait.
Imports Plugin

<Serializable()> _
Public Class Host
    Inherits Plugin.Host

    Private _logedin As Boolean = False

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            Return 3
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
        r.Problem = Host.Problems.Unknown
        Dim _http As Plugin.Http.Result
        dl.Log.Add(New Plugin.LogEntry(Log.Satus.Init))

        _http = Plugin.Http.SendMore(dl.Url.DecryptSecureString)
        If _http.Html.Contains("Your requested file is not found") = True Then
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Parse, "Your requested file is not found", Drawing.Color.IndianRed))
            r.Problem = Host.Problems.FileNotFound
            Return r
        ElseIf _http.Html.Contains("You have got max allowed download sessions") Then
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Parse, "Downloadlimit reached - Wait 60 minutes", Drawing.Color.IndianRed))
            ' Local time 60 minutes ahead, in ticks, is when the download may be retried.
            dl.Host.DownloadAt = DateTime.Now().AddMinutes(60).Ticks
            r.Problem = Host.Problems.WaitTilDownload
            Return r
        End If
        ' Adding 11, the length of the .location=" marker with its quote, starts the text at the
        ' link itself.
        _http.Html = _http.Html.Substring(_http.Html.LastIndexOf(".location=""") + 11)
        ' Cutting before the first "; leaves only the link.
        _http.Html = _http.Html.Substring(0, _http.Html.IndexOf(""";"))
        dl.Status.WaitTo = DateTime.Now.AddSeconds(21)
        ' Blocks this thread for the same 21 seconds shown in WaitTo before the link is requested.
        Threading.Thread.Sleep(21000)

        _http = Plugin.Http.SendMore(_http.Html, , , , dl.Url.DecryptSecureString, , False, dl.Cookie)

        If _http.Failure = True Then
            r.Problem = Host.Problems.Download
            Return r
        End If
        ' An HTML page with this exact content type, in place of the file, is treated as a
        ' database error and retried after 30 seconds.
        If _http.Response.ContentType = "text/html; charset=UTF-8" Then
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Parse, "SharePlace DB Error - Wait 30 seconds", Drawing.Color.IndianRed))
            dl.Host.DownloadAt = DateTime.Now.AddSeconds(30).Ticks
            r.Problem = Host.Problems.TryAgainLater
            Return r
        End If
        r.Response = _http.Response
        Return r
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return True
    End Function
    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim _filename As String = url
        Try
            Dim _tmp As String = url.Substring(url.LastIndexOf("/") + 1)
            ' For a url ending in "/abc.html" the name is "abc". When no ".html" follows the last
            ' slash, the exception is caught and the whole url is returned.
            _filename = _tmp.Substring(0, _tmp.IndexOf(".html"))

        Catch ex As Exception

        End Try
        Return _filename
    End Function

End Class
