' Acts as the download plugin for one file hosting site: it reports download limits, checks
' whether a link is online, reads a display name and drives the download itself. GetReponse
' fetches the link's page, logs the name and size, asks the user to type a captcha, posts the
' page's fid with that code and hands back the first non-HTML response. GetReponse uses the
' download's cookie for the page and the captcha, so both belong to one session. CheckOnline and
' ParseFileName each fetch the page again on their own, without that cookie.
Imports System.Net
Imports System.IO
Imports System.Collections.Specialized
Imports System.Drawing

Imports Plugin
Imports Plugin.Http
Imports System.Web

<Serializable()> _
Public Class Host
    Inherits Plugin.Host

#Region "Properties"

    ''' <summary>
    ''' Backing field for Logedin; no other member of this class reads or writes it.
    ''' </summary>
    Private _logedin As Boolean = False

#End Region

#Region "Public Member"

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

    Public Property Logedin As Boolean
        Get
            Return _logedin
        End Get
        Set(ByVal value As Boolean)
            _logedin = value
        End Set
    End Property

    ''' <summary>
    ''' Each outcome ends in a Return. Log entries are added to dl.Log, and failures are reported
    ''' through TmpResult.Problem.
    ''' </summary>
    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim TmpResult As Plugin.Host.Result = Nothing
        TmpResult.Problem = Host.Problems.None
        Dim res As Http.Result = Nothing
        Dim params As New NameValueCollection
        Dim fidhtml As String = ""
        ' LogEntry
        dl.Log.Add(New LogEntry(Log.Satus.Information))
        ' Get html code
        Do
            res = Http.SendMore(dl.Url.DecryptSecureString, "", Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True)
            ' The page is checked for the host's "missing or complaint" and "hardware fault"
            ' messages before any parsing, so those pages end here.
            If res.Html.Contains("Diese Datei existiert nicht / Beschwerde eingegangen") Then
                dl.Log.Add(New LogEntry(Log.Satus.Problem, "File not available", Color.IndianRed))
                TmpResult.Problem = Host.Problems.FileNotFound
                Return TmpResult
            End If
            If res.Html.Contains("Hardware-Defekt") Then
                dl.Log.Add(New LogEntry(Log.Satus.Problem, "Hardware-Defekt!", Color.IndianRed))
                TmpResult.Problem = Host.Problems.Other
                Return TmpResult
            End If
            ' Get filename and dateisize
            Dim filename As String = ""
            Dim fsize As String = ""
            ' Any parse failure, such as IndexOf returning -1 and Substring throwing, is swallowed
            ' by the empty Catch. The captcha step then still runs without a name entry in the
            ' log.
            Try
                If res.Html.Contains("offline") Then
                    res.Html = res.Html.Substring(res.Html.IndexOf("Fileserver"))
                    filename = res.Html.Substring(0, res.Html.IndexOf("</")) & " offline"
                End If
                ' The page is cut down to start at "Fileserver", and the text up to the next "</"
                ' is taken as the name. This trimmed html is also what the fid search below works
                ' on, so the fid field must come later in the page.
                res.Html = res.Html.Substring(res.Html.IndexOf("Fileserver"))
                filename = res.Html.Substring(0, res.Html.IndexOf("</"))
                res.Html = res.Html.Substring(res.Html.IndexOf("font-size:8pt;"))
                ' Adding 2 skips the `">` that closes the style attribute: `font-size:8pt;">12
                ' MB</` yields "12 MB".
                res.Html = res.Html.Substring(res.Html.IndexOf(""">") + 2)
                fsize = res.Html.Substring(0, res.Html.IndexOf("</"))
                filename = filename & ": " & fsize
                If filename.Contains("offline") Then
                    dl.Log.Add(New LogEntry(Log.Satus.Success, filename, Color.IndianRed))
                    TmpResult.Problem = Host.Problems.Other
                    Return TmpResult
                End If
                dl.Log.Add(New LogEntry(Log.Satus.Success, HttpUtility.HtmlDecode(filename)))
            Catch ex As Exception

            End Try
            ' LogEntry
            dl.Log.Add(New LogEntry(Log.Satus.Waiting))
            ' Display captcha form
            Dim captchaForm As New captcha.Captcha("http://www.fast-load.net/includes/captcha123.php", Me.Info, dl.Cookie)
            ' Only a Cancel status stops the download. Any other status goes on to post
            ' captchaForm.Code.
            If captchaForm.CheckCaptcha(5) = captcha.Captcha.Status.Cancel Then
                dl.Log.Add(New LogEntry(Log.Satus.Problem, "no captchacode entered!", Color.IndianRed))
                TmpResult.Problem = Problems.WrongCaptchaCode
                Return TmpResult
            End If
            ' Get fid
            res.Html = res.Html.Substring(res.Html.IndexOf("name=""fid"" value=""") + 18)
            fidhtml = res.Html.Substring(0, res.Html.IndexOf(""" /"))
            ' Download url
            res = Http.SendMoreTimes("http://www.fast-load.net/download.php", "fid=" & fidhtml & "&captcha=" & captchaForm.Code & "&action=start download", Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)
            ' Check errors
            If res.Failure = True Then
                dl.Log.Add(New LogEntry(Log.Satus.Success, "Can't connect to the server", Color.IndianRed))
                TmpResult.Problem = Problems.Other
                Return TmpResult
            End If
            ' An HTML reply means the server returned a page instead of the file. The body is
            ' checked against the known messages, and anything else is logged as an unknown error.
            If res.Response.ContentType.StartsWith("text/html") Then
                Dim srhtml As New StreamReader(res.Response.GetResponseStream)
                res.Html = srhtml.ReadToEnd
                srhtml.Close()
                If res.Html.Contains("wrong captcha") Then
                    dl.Log.Add(New LogEntry(Log.Satus.Problem, "Captchacode wrong", Color.IndianRed))
                    TmpResult.Problem = Host.Problems.WrongCaptchaCode
                    Return TmpResult
                End If
                If res.Html.Contains("Diese Datei existiert nicht / Beschwerde eingegangen") Then
                    dl.Log.Add(New LogEntry(Log.Satus.Problem, "File not available", Color.IndianRed))
                    TmpResult.Problem = Host.Problems.FileNotFound
                    Return TmpResult
                End If
                If res.Html.Contains("Hardware-Defekt") Then
                    dl.Log.Add(New LogEntry(Log.Satus.Problem, "Hardware-Defekt!", Color.IndianRed))
                    TmpResult.Problem = Host.Problems.Other
                    Return TmpResult
                End If
                dl.Log.Add(New LogEntry(Log.Satus.Problem, "Unknown error", Color.IndianRed))
                TmpResult.Problem = Host.Problems.Other
                Return TmpResult
            Else
                ' In this Else branch the content type does not start with "text/html", so it
                ' differs from both strings. The condition holds, and the response is handed back
                ' to the caller.
                If (res.Failure = False And res.Response.ContentType <> "text/html") Or res.Response.ContentType <> "text/html; charset=UTF-8" Then
                    TmpResult.Response = res.Response
                    Return TmpResult
                End If
            End If
        Loop

    End Function

    ''' <summary>
    ''' Returns False when either German marker appears or the request failed. It sends no cookie,
    ''' so it is independent of any download session.
    ''' </summary>
    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Dim onlineStatus As Plugin.Http.Result = Nothing
        onlineStatus = Http.SendMore(dl.Url.DecryptSecureString, "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        If (onlineStatus.Html.Contains("Datei existiert nicht") Or onlineStatus.Html.Contains("Beschwerde eingegangen")) Then
            Return False
        ElseIf onlineStatus.Failure Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the URL unchanged.
    ''' </summary>
    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim FileName As String = url
        Try
            Dim res As Plugin.Http.Result = Plugin.Http.SendMoreTimes(url, "", Http.HTTPMethod.POST, "", "", False, True, Nothing, True)
            ' 16 is the length of "font-size:8pt;" plus the two characters `">`. The name is the
            ' first text after that style, up to the next "</".
            res.Html = res.Html.Substring(res.Html.IndexOf("font-size:8pt;") + 16)
            FileName = res.Html.Substring(0, res.Html.IndexOf("</"))
            ' A result containing "PUBLIC", or any exception while fetching or parsing, leaves the
            ' URL itself as the name.
            If FileName.Contains("PUBLIC") Then
                FileName = url
            End If
        Catch ex As Exception

        End Try
        Return FileName
    End Function


#End Region

End Class
