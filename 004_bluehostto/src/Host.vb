' Downloads files from one file-hosting site as a free user, building on the Plugin host base.
' ParseFileName fetches the page and reads the display name, and it records in online_check
' whether a name was found, which CheckOnline returns later. GetReponse loads the file page and
' posts the session value back to choose the free mirror. It then reloads the page to read the
' wait time and four hidden form values, sleeps for that wait, and posts those values. dl.Cookie
' is passed to every request, so the calls run in this order.
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Threading
Imports System.Net
Imports Plugin

<Serializable()> Public Class Host : Inherits Plugin.Host

    Dim _logedin As Boolean = False
    ''' <summary>
    ''' Only ParseFileName writes this and only CheckOnline reads it, so CheckOnline reports the
    ''' most recent name lookup.
    ''' </summary>
    Dim online_check As Boolean = True


    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            ' One free download at a time, which matches the one-download-at-once reply handled in
            ' GetReponse.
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


    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Result
        Dim hostResult As Result
        hostResult.Problem = Problems.NoProblem

        Dim bluehostVers2dl, access, phpSessionId, downloadV2Hash As String
        bluehostVers2dl = ""
        access = ""
        phpSessionId = ""
        downloadV2Hash = ""
        Dim matched As Match
        Dim res As Http.Result
        dl.Log.Add(New LogEntry(Log.Satus.WaitingPage))

        res = Http.SendMore(dl.Url.DecryptSecureString(), "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString(), False, True, dl.Cookie, True)
        ' A redirect to the site's index page means the link is dead, so this is checked before
        ' any parsing.
        If res.Response.ResponseUri.AbsoluteUri = "http://bluehost.to/index.php" Then
            dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "File is not available", System.Drawing.Color.IndianRed))
            hostResult.Problem = Problems.FileIsNotAvailable
            Return hostResult
        End If
        ' The hidden UPLOADSCRIPT_LOGSESSION value is required by the mirror-choice post below.
        matched = Regex.Match(res.Html, "name=""UPLOADSCRIPT_LOGSESSION"" value=""([^""]*)""")

        If Not matched.Success Then
            dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "Downloaderror", System.Drawing.Color.IndianRed))
            hostResult.Problem = Problems.FileIsNotAvailable
            Return hostResult
        End If


        ' Posting the session value with mirror=free chooses the free path; this reply is not
        ' read, and the page is fetched again to get the wait page.
        res = Http.SendMore("http://bluehost.to/goback.php", String.Format("UPLOADSCRIPT_LOGSESSION={0}&mirror=free", matched.Groups(1).Captures(0).Value), Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString(), False, True, dl.Cookie, True)

        res = Http.SendMore(dl.Url.DecryptSecureString(), "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString(), False, True, dl.Cookie, True)
        ' The wait page sets a script variable to the wait in seconds, e.g. var start=30; yields
        ' "30".
        matched = Regex.Match(res.Html, "var start=(\d+);")
        Dim waittime As String
        If Not matched.Success Then
            dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "Can't find Waittime", System.Drawing.Color.IndianRed))
            hostResult.Problem = Problems.FileIsNotAvailable
            Return hostResult
        End If

        waittime = matched.Groups(1).Captures(0).Value

        ' Each skip is the field name's length plus 9, the length of " value=", e.g. 15+9=24, and
        ' lands on the value, which runs to the next " /. The HTML is cut forward each time, so
        ' the four fields must appear in this order.
        res.Html = res.Html.Substring(res.Html.IndexOf("BluehostVers2dl") + 24)
        bluehostVers2dl = res.Html.Substring(0, res.Html.IndexOf(""" /"))
        res.Html = res.Html.Substring(res.Html.IndexOf("DownloadV2Hash") + 23)
        downloadV2Hash = res.Html.Substring(0, res.Html.IndexOf(""" /"))
        res.Html = res.Html.Substring(res.Html.IndexOf("PHPSESSID") + 18)
        phpSessionId = res.Html.Substring(0, res.Html.IndexOf(""" /"))
        res.Html = res.Html.Substring(res.Html.IndexOf("access") + 15)
        access = res.Html.Substring(0, res.Html.IndexOf(""" /"))
        ' Start and WaitTo show the pending wait in the download status while the thread sleeps.
        dl.Status.Start = DateTime.Now
        dl.Status.WaitTo = DateTime.Now.AddSeconds(Double.Parse(waittime))

        dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "Wait " & waittime & " seconds"))
        ' Blocks this thread for the whole wait, e.g. "30" becomes 30000 ms.
        Thread.Sleep(waittime * 1000)

        Dim pc As New Collections.Specialized.NameValueCollection
        pc.Add("BluehostVers2dl", bluehostVers2dl)
        pc.Add("DownloadV2Hash", downloadV2Hash)
        pc.Add("PHPSESSID", phpSessionId)
        pc.Add("access", access)
        ' Sends the four scraped values back to the file URL as form fields to request the file
        ' itself.
        res = Http.SendMoreTimes(dl.Url.DecryptSecureString(), Http.Parameter(pc), Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString(), False, False, dl.Cookie, True)

        If res.Failure Then
            hostResult.Problem = Problems.FileIsNotAvailable
            Return hostResult
        End If

        ' An HTML reply means no file was served, so its text is checked for known refusal
        ' messages; any other page becomes SomethingWentWrong.
        If res.Response.ContentType.StartsWith("text/html") Then
            Dim reader As StreamReader = New StreamReader(res.Response.GetResponseStream())
            res.Html = reader.ReadToEnd()
            reader.Close()
            If res.Html.Contains("Ihnen ist nur ein Download zur selben zeit erlaubt") Then
                dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "Problem: Only one download at the same time", System.Drawing.Color.IndianRed))
                hostResult.Problem = Problems.FreeUserNeedsToWait
                Return hostResult

            ElseIf res.Html.Contains("DOWNLOAD VIA DOWNLOADMANAGER NUR VON 0 BIS 10 UHR (HAPPYHOUR)") Then
                dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "DOWNLOAD VIA DOWNLOADMANAGER NUR VON 0 BIS 10 UHR (HAPPYHOUR)"))
                hostResult.Problem = Problems.FileIsNotAvailable
                Return hostResult
            End If
            dl.Log.Add(New LogEntry(Log.Satus.ErrorMessage, "Can't download from Bluehost.to"))
            hostResult.Problem = Problems.SomethingWentWrong
            Return hostResult
        End If

        ' Any non-HTML reply counts as the file, and the open response goes to the caller, which
        ' reads the body.
        hostResult.Response = res.Response
        Return hostResult


    End Function

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return online_check
    End Function
    Public Overrides Sub Login(ByVal dl As Plugin.Download)
    End Sub

    Public Overrides Function ParseUrl(ByRef url As String) As String

        Return url

    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        ParseFileName = url
        ' If the request throws, online_check stays True and the URL is the name, so a failed
        ' lookup still counts as online.
        online_check = True
        Try
            Dim res As Http.Result = Http.SendMoreTimes(url, "", Http.HTTPMethod.POST, "", "", False, True, Nothing, True)
            ' The name sits in a center element after a sans-serif style; the 21-character marker
            ' is skipped and the name ends at the next closing tag.
            If res.Html.Contains("sans-serif;""><center>") Then
                Dim Name = res.Html.Substring(res.Html.IndexOf("sans-serif;""><center>") + 21)
                ParseFileName = Name.Substring(0, Name.IndexOf("</"))
                online_check = True
                Exit Function
            End If
            ParseFileName = url
            ' No marker means no name was found, so CheckOnline will report the file as offline.
            online_check = False
        Catch ex As Exception
        End Try
    End Function
End Class
