' Downloads files from filefactory.com for the plugin host by scraping its HTML pages.
' ParseFileName reads the file page, takes the title from its first h1 heading, and records online
' state in a field that CheckOnline later returns, so CheckOnline reflects only the latest
' ParseFileName call. GetReponse makes requests in a fixed order: the file page, then the page
' behind its /dlf/ link, then the final download link after sleeping through the page's countdown.
' Known error texts on a page map to a Problems value and a log entry, and end the attempt early.
#Region "Imports"
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Net
Imports System.IO
Imports System.Drawing

Imports Plugin
#End Region
#Region "Host"
<Serializable()> _
Public Class Host
    Inherits Plugin.Host

#Region "Constant Error Strings"
    ''' <summary>
    ''' These texts are matched as plain substrings of the page HTML, both on the first page and on
    ''' the HTML retry of the final link.
    ''' </summary>
    Private Const ERROR_NOTFOUND As String = "this file is no longer available"
    Private Const ERROR_BUSY As String = "no free download slots available"
    Private Const ERROR_LIMIT As String = "have exceeded the download limit for free users"
#End Region

#Region "Constructor"
    Sub New()
        MyBase.New()
    End Sub
#End Region

    ''' <summary>
    ''' This field is written by ParseFileName and read by CheckOnline. It starts True, so a
    ''' CheckOnline call before any ParseFileName call reports online.
    ''' </summary>
    Private online_status As Boolean = True

#Region "Properties Overrides"

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return 20
        End Get
    End Property

#End Region

#Region "GetReponse()"
    ''' <summary>
    ''' Problem starts as None, and each early exit overwrites it. Only the force-download branch
    ''' and the final Else hand a Response back to the caller.
    ''' </summary>
    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim ret As New Plugin.Host.Result

        Dim link As String
        Dim res As Plugin.Http.Result

        Dim wait As String = ""

        ret.Problem = Problems.None

        dl.Log.Add(New Plugin.LogEntry(Log.Satus.Information))
        res = Plugin.Http.SendMore(dl.Url, "", , , , , True, dl.Cookie, True)
        Dim chk As Match

        ' Transport failure, a non-HTML reply and HTTP 404 are all grouped as WrongUrl. This check
        ' runs before any HTML text is inspected.
        If (res.Response.ContentType.StartsWith("text/html") = False OrElse res.Failure = True OrElse res.Response.StatusCode = Net.HttpStatusCode.NotFound) Then
            ret.Problem = Problems.WrongUrl
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Ungültige URL"))
            Return ret

        ElseIf res.Html.Contains(ERROR_NOTFOUND) Then
            ret.Problem = Problems.Offline
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "This file is no longer available", Color.IndianRed))
            Return ret

        ElseIf res.Html.Contains(ERROR_BUSY) Then
            ret.Problem = Problems.Offline
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "No free download slots available", Color.IndianRed))
            Return ret

        ElseIf res.Html.Contains(ERROR_LIMIT) Then
            ' The wait is read from the page text. For "Please wait 12 minutes", skipping the 12
            ' characters of "Please wait " leaves "12 minutes…", the text up to the next space is
            ' "12", and DownloadAt becomes now plus 12 minutes, in ticks.
            res.Html = res.Html.Substring(res.Html.IndexOf("Please wait ") + 12)
            wait = res.Html.Substring(0, res.Html.IndexOf(" "))
            dl.Host.DownloadAt = Date.Now.AddMinutes(wait).Ticks
            ret.Problem = Problems.MaxDownloads
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, String.Format("Exceeded the download limit - Wait {0} minutes", wait), Color.IndianRed))
            Return ret

        ElseIf res.Html.Contains("server hosting the file you are requesting is currently down") Then
            ret.Problem = Problems.ServerNotAvailable
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Server is currently down", Color.IndianRed))
            Return ret

        ElseIf res.Html.Contains("downloading too many files") Then
            ret.Problem = Problems.MaxDownloads
            ' No wait time is read here. A fixed 5-minute delay is set on both WaitTo and
            ' DownloadAt.
            dl.Status.WaitTo = Date.Now.AddMinutes(5)
            dl.Host.DownloadAt = Date.Now.AddMinutes(5).Ticks
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Downloading too many files", Color.IndianRed))
            Return ret
        End If


        link = ""
        Try
            ' This takes the relative path from "/dlf/" up to the closing quote before " id". For
            ' example, /dlf/abc" id=… yields /dlf/abc, which is then appended to the site root.
            res.Html = res.Html.Substring(res.Html.IndexOf("/dlf/"))
            link = res.Html.Substring(0, res.Html.IndexOf(""" id"))

            res = Plugin.Http.SendMore("http://www.filefactory.com" & link, , , , dl.Url.DecryptSecureString, , True, dl.Cookie, True)

            ' If the anchor is absent, Captures(0) throws, and the Catch below turns that into
            ' Problems.Unknown.
            chk = Regex.Match(res.Html, "<a href=""([^\""]+)"">Click here to begin your download</a>")
            link = chk.Groups(1).Captures(0).Value

            ' The 22 skipped characters are the length of id="startWait" value=". For value="30",
            ' wait is "30", WaitTo is now plus 30 seconds, and the thread sleeps 32000 ms.
            res.Html = res.Html.Substring(res.Html.IndexOf("id=""startWait"" value=""") + 22)
            wait = res.Html.Substring(0, res.Html.IndexOf(""""))

            dl.Status.Start = System.DateTime.Now
            dl.Status.WaitTo = System.DateTime.Now.AddSeconds(Double.Parse(wait))
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Failed, "Wait " & wait & " seconds"))

            ' The calling thread is blocked for the whole countdown plus 2 seconds before the
            ' final link is requested.
            Threading.Thread.Sleep((CDbl(wait) + 2) * 1000) '' Damit der Link auch gueltig ist :)

            res = Plugin.Http.SendMore(link, , , , dl.Url.DecryptSecureString, , , dl.Cookie, True)
        Catch ex As Exception
            ' Any exception during scraping, waiting or the final request ends the attempt as
            ' Unknown, with no detail from ex logged.
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Unhandled Exception", Color.IndianRed))
            ret.Problem = Problems.Unknown
            Return ret
        End Try

        ' Only a successful application/force-download reply counts as the file stream, and its
        ' Response is returned for the caller to read.
        If res.Failure = False And res.Response.ContentType = "application/force-download" Then
            ret.Problem = Problems.None
            ret.Response = res.Response
            Return ret
        ElseIf res.Response.ContentType.StartsWith("text/html") = True Then
            ' An HTML reply is fetched again with the same flags as the first request, then
            ' checked against the same error texts as the first page. If none of them match, the
            ' result is ServerNotAvailable.
            res = Plugin.Http.SendMore(link, , , , dl.Url.DecryptSecureString, , True, dl.Cookie, True)
            If res.Html.Contains(ERROR_NOTFOUND) Then
                ret.Problem = Problems.Offline
                dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "This file is no longer available", Color.IndianRed))
                Return ret
            ElseIf res.Html.Contains(ERROR_BUSY) Then
                ret.Problem = Problems.Offline
                dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "No free download slots available", Color.IndianRed))
                Return ret
            ElseIf res.Html.Contains(ERROR_LIMIT) Then
                res.Html = res.Html.Substring(res.Html.IndexOf("Please wait ") + 12)
                wait = res.Html.Substring(0, res.Html.IndexOf(" "))
                dl.Host.DownloadAt = Date.Now.AddMinutes(wait).Ticks
                ret.Problem = Problems.MaxDownloads
                dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, String.Format("Exceeded the download limit - Wait {0} minutes", wait), Color.IndianRed))
                Return ret

            ElseIf res.Html.Contains("server hosting the file you are requesting is currently down") Then
                ret.Problem = Problems.ServerNotAvailable
                dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Server is currently down", Color.IndianRed))
                Return ret

            ElseIf res.Html.Contains("downloading too many files") Then
                ret.Problem = Problems.MaxDownloads
                dl.Status.WaitTo = System.DateTime.Now.AddMinutes(5)
                dl.Host.DownloadAt = Date.Now.AddMinutes(5).Ticks
                dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Downloading too many files", Color.IndianRed))
                Return ret
            End If
            dl.Log.Add(New Plugin.LogEntry(Log.Satus.Failed, "Can't get Stream", Color.IndianRed))
            ret.Problem = Problems.ServerNotAvailable
            Return ret
        Else
            ' Any other content type is passed through with Problem still None, as set at the
            ' start.
            ret.Response = res.Response
            Return ret
        End If

    End Function

#End Region

    ''' <summary>
    ''' URLs are used exactly as given, with no normalisation.
    ''' </summary>
    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return online_status
    End Function

    ''' <summary>
    ''' The name is the text between the first &lt;h1&gt; and the following "&lt;/", HTML-decoded.
    ''' With no &lt;h1&gt;, IndexOf gives -1 and +4 starts at index 3, so a page opening with a
    ''' DOCTYPE yields text containing "html PUBLIC". In that case the URL itself is returned and
    ''' the file is marked offline. After an exception, online_status may keep its previous value,
    ''' and an empty or partial name is returned.
    ''' </summary>
    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim fileName As String = ""

        Try
            Dim res As Plugin.Http.Result
            Dim html As String
            res = Plugin.Http.SendMoreTimes(url)
            html = res.Html.Substring(res.Html.IndexOf("<h1>") + 4)
            fileName = html.Substring(0, html.IndexOf("</"))
            fileName = HttpUtility.HtmlDecode(fileName)

            If res.Html.Contains(ERROR_NOTFOUND) = True Then
                online_status = False
            ElseIf res.Html.Contains(ERROR_BUSY) = True Then
                online_status = False
            Else
                online_status = True
            End If

            If fileName.Contains("html PUBLIC") Then
                online_status = False
                Return url
            End If
        Catch ex As Exception
        End Try

        Return fileName
    End Function
End Class
#End Region
