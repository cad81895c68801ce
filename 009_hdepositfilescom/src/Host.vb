' Handles depositfiles downloads for the plugin framework. GetReponse posts the gateway form to
' the English file page, reads the HTML for a concurrent-download limit, a wait interval or a
' hidden download link, and then requests that link with the download's cookie. ParseFileName and
' CheckOnline fetch the page and scan it for fixed text markers. Outcomes reach the caller through
' the Problem field of a Host.Result.
Imports Plugin

<System.Serializable()> _
Public Class Host
    Inherits Plugin.Host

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

    Public Overrides Function GetReponse(ByVal dl As Download) As Plugin.Host.Result
        Dim Response As New Plugin.Host.Result()
        Dim Result As Http.Result
        ' Stays the Problem if no branch below replaces it.
        Response.Problem = Host.Problems.DownloadNotAvailible
        dl.Log.Add(New LogEntry(Log.Satus.Extended))

        ' Sends gateway_result=1 as a POST, passing the download's cookie so the session carries
        ' over to the link request.
        Result = Http.SendMore( _
            dl.Url.DecryptSecureString().Replace("depositfiles.com/files", "depositfiles.com/en/files"), _
            "gateway_result=1", Http.HTTPMethod.POST, , , , , dl.Cookie)
        If Result.Html.Contains("#simultaneous_downloads_limit") Then
            Response.Problem = Host.Problems.NoMoreDownloads
            Return Response
        End If
        If Result.Html.Contains("html_download_api-limit_interval") Then
            ' The offset 34 is the length of the marker plus its closing quote and bracket, so
            ' text like interval">60< leaves 60< here, and the next line cuts it to 60.
            Dim strwait As String = Result.Html.Substring(Result.Html.IndexOf("html_download_api-limit_interval"">") + 34)
            strwait = strwait.Substring(0, strwait.IndexOf("<"))
            Dim intWait As Integer
            Try
                intWait = Integer.Parse(strwait)
            Catch ex As Exception
                ' Unparseable text gives zero, which makes WaitTo the current time.
                intWait = 0
            End Try
            dl.Status.WaitTo = Date.Now.AddSeconds(intWait)
            Response.Problem = Host.Problems.MustWait
            Return Response
        End If
        If Result.Html.Contains("<div id=""download_url"" style=""display:none;"">") Then
            Result.Html = Result.Html.Substring(Result.Html.IndexOf("<div id=""download_url"" style=""display:none;"">"))
            ' The offset 14 skips the opening text of the form tag, leaving the action URL up to
            ' its closing quote.
            Result.Html = Result.Html.Substring(Result.Html.IndexOf("<form action=""") + 14)
            Result.Html = Result.Html.Substring(0, Result.Html.IndexOf(""""))
            Result = Http.SendMore(Result.Html, , , , , , False, dl.Cookie)
            ' Uses the final segment of the response URI as the file name, so a request ending in
            ' /abc/file.zip yields file.zip.
            Result.Response.Headers("Content-Disposition") = Result.Response.ResponseUri.AbsoluteUri.Substring(Result.Response.ResponseUri.AbsoluteUri.LastIndexOf("/") + 1)
        End If
        ' Checks whichever request ran last, the gateway POST or the link request.
        If Result.Failure Then
            Response.Problem = Host.Problems.RetryImmediatly
            Return Response
        End If

        Response.Problem = Host.Problems.DownloadNotAvailible
        Response.Response = Result.Response
        Return Response
    End Function

    ''' <summary>
    ''' ByRef, so the caller's url is rewritten to the English path.
    ''' </summary>
    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim _Result As Http.Result
        url = url.Replace("depositfiles.com/files", "depositfiles.com/en/files")
        _Result = Http.SendMore(url)
        ' Any page containing "exist" counts as a missing file, and this message comes back in
        ' place of a name.
        If _Result.Html.Contains("exist") Then Return "The File does not exist."
        ' The offset 10 skips the opening of the bold title attribute, so the name is read up to
        ' the next quote.
        _Result.Html = _Result.Html.Substring(_Result.Html.IndexOf("<b title=""") + 10)
        Return (_Result.Html.Substring(0, _Result.Html.IndexOf("""")))
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Download) As Boolean
        Dim _Result As Http.Result
        _Result = Http.SendMore(dl.Url)
        Return Not _Result.Html.Contains("exist")
    End Function
End Class

'Besonderheit: Man kann dasselbe file in verschiedenen sprachen hosten und downloaden.
'umlaute geben trotz utf-8 komische ausdrücke, wir verwenden daher die englische
