Imports Plugin
Imports System.Web
Imports System.Net

''' <summary>
''' Plugin host for one file-hosting site. GetReponse turns a queued download into either a ready
''' file response or a Problem code. Login builds a premium session in the shared Http.cookie
''' container and records success in logged_in. ParseFileName fetches the file page, sets
''' online_status for CheckOnline, and extracts a display name. One instance serves many downloads,
''' so these fields carry state from one call to the next.
''' </summary>
<Serializable()> Public Class Host
    Inherits Plugin.Host

#Region " Download Status Responses "
    ''' <summary>
    ''' Each of these marker strings is matched with Contains against fetched page HTML to pick an
    ''' outcome. They are never shown to the user except where the temporary-unavailable text is
    ''' copied into the download log.
    ''' </summary>
    Const ERROR_NOTFOUND As String = "Sorry, we don't host the requested file"
    Const ERROR_DL_LIMIT As String = "download_limit.tpl"
    Const ERROR_TMP_NOTAVL As String = "This file is currently unavailable"
    Const ERROR_CAPTCHA As String = "You may forgot the security code or it might be wrong"
#End Region 'Download Status Responses

    ''' <summary>
    ''' Set only by Login, under its lock, and read by GetReponse. If a premium download arrives
    ''' while this is False, GetReponse skips every branch and returns Problem Unknown.
    ''' </summary>
    Dim logged_in As Boolean = False

    ''' <summary>
    ''' Returns a Result carrying one of two things. It holds an open file Response for the caller
    ''' to stream, or it holds a Problem with the Response left empty. Premium requests reuse the
    ''' session cookies that Login stored in dl.Cookie. Free requests build a fresh cookie container
    ''' that is threaded through every request and the captcha solver, so the site sees one session.
    ''' Every exit path writes progress to the log file opened below.
    ''' </summary>
    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim html As String = ""
        Dim result As New Plugin.Host.Result
        Dim result2 As Http.Result = Nothing
        Dim cookies As New Net.CookieContainer
        Dim filecontrol As Integer = 0
        Dim link As String = ""
        Dim downloadurl As String = ""
        Dim match As Text.RegularExpressions.Match = Nothing
        Dim param As New Specialized.NameValueCollection
        Dim captchaPageTries As Integer = 0

        ' Zurücksetzen
        result2 = Nothing
        ' Unknown is the fallback outcome. Any path that ends at the final Return without setting
        ' a Problem or Response reports it, such as a premium page that matches no known marker.
        result.Problem = Host.Problems.Unknown : dl.Log.Add(New LogEntry(Log.Satus.Connect))

#Region " FileLog "
        ' FileMode.Create truncates the log on every call, so it only holds the most recent
        ' attempt. The path is relative to the process working directory. Several branches flush
        ' explicitly because the writer is never closed, and unflushed text would otherwise be
        ' lost.
        Dim filestream As New IO.FileStream("log/netload_log.txt", IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.ReadWrite)
        Dim fwriter As New IO.StreamWriter(filestream)
        Try
            fwriter.WriteLine("-- Init Plugin (1.1.6d) | " & Date.Now)
            fwriter.WriteLine("Loginstatus: " & logged_in.ToString)
        Catch ex As Exception
        End Try
#End Region 'FileLog

#Region " Premium Link "

        ' The package type selects the branch. Premium relies on the login session, while free
        ' scrapes the public wait, captcha and countdown pages.
        If dl.Package.Options.Type = Host.Type.Premium Then

            ' A premium request that finds no login skips this block and falls through to the
            ' final Return with Problem Unknown.
            If logged_in Then
                fwriter.WriteLine("Premiumload")
                dl.Log.Add(New LogEntry(Log.Satus.Other, "Premiumload"))

                ' Sende GET-Request
                result2 = Http.SendMore(dl.Url.DecryptSecureString, "", Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)

                ' An octet-stream reply means the site served the file directly, so the response
                ' is handed back unread for the caller to download.
                If result2.Response.Headers.Get("Content-Type") = "application/octet-stream" Then
                    fwriter.WriteLine("Downloadstream received")
                    result.Response = result2.Response
                    Return result
                Else
                    fwriter.WriteLine("Menuell Download")
                    ' The body is read here because SendMore was called with a flag that leaves
                    ' Html unread when the reply might be a file.
                    Dim readstream As New IO.StreamReader(result2.Response.GetResponseStream)
                    result2.Html = readstream.ReadToEnd()
                    readstream.Close()
                    Try
                        ' This copies the page from "<body>" up to "Footer" for the log. If either
                        ' marker is missing, IndexOf returns -1 and Substring throws, and the
                        ' empty Catch simply skips the logging.
                        html = result2.Html.Substring(result2.Html.IndexOf("<body>"))
                        Dim htmlshort As String = html.Substring(0, html.IndexOf("Footer"))
                        fwriter.WriteLine("HTML ----------------------------------------------------")
                        fwriter.WriteLine(htmlshort)
                        fwriter.WriteLine("HTML END ------------------------------------------------")
                    Catch ex As Exception
                    End Try
                    If result2.Html.Contains(ERROR_NOTFOUND) Then
                        result.Problem = Host.Problems.FileNotFound
                        dl.Log.Add(New LogEntry(Log.Satus.Other, "File not found", Drawing.Color.IndianRed))
                        Return result

                    ElseIf result2.Html.Contains(ERROR_TMP_NOTAVL) Then
                        result.Problem = Host.Problems.Download_failed
                        dl.Log.Add(New LogEntry(Log.Satus.Other, ERROR_TMP_NOTAVL, Drawing.Color.IndianRed))
                        Return result

                    ElseIf result2.Html.Contains("the download is started automatically") Then

                        ' The link follows the first "Orange_Link" marker. The +6 skips the six
                        ' characters of `href="`, and the URL runs to the next double quote. For
                        ' example, `Orange_Link" href="X"` yields X.
                        If result2.Html.Contains("Orange_Link") Then
                            result2.Html = result2.Html.Substring(result2.Html.IndexOf("Orange_Link"))
                            result2.Html = result2.Html.Substring(result2.Html.IndexOf("href=") + 6)
                            downloadurl = result2.Html.Substring(0, result2.Html.IndexOf(""""))
                            fwriter.WriteLine("Downloadlink found!")

                            ' Sende Download GET-Request
                            result2 = Http.SendMoreTimes(downloadurl, "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)

                            ' Bei einem Fehler
                            If result2.Response.ContentType.StartsWith("text/html") Then
                                ' Even when the download URL answers with an HTML page, the
                                ' outcome is a failure rather than a retry.
                                fwriter.WriteLine("Wrong Contenttype: text/html")
                                fwriter.WriteLine("------------------------------------------------------")
                                fwriter.WriteLine(result2.Html)
                                fwriter.WriteLine("-------------------------------------------------------")
                                result.Problem = Host.Problems.Download_failed
                                dl.Log.Add(New LogEntry(Log.Satus.Other, "Wrong Contenttype"))
                                Return result
                            Else
                                fwriter.Flush()
                                filestream.Flush()
                                result.Response = result2.Response
                                Return result
                            End If
                        Else
                            ' The auto-start text was present but no Orange_Link followed. Any
                            ' other page that matches none of the three markers falls out of the
                            ' block with Problem Unknown.
                            fwriter.WriteLine("Unknown error")
                            fwriter.WriteLine("------------------------------------------------------")
                            fwriter.WriteLine(result2.Html)
                            fwriter.WriteLine("-------------------------------------------------------")
                            fwriter.Flush()
                            filestream.Flush()
                            result.Problem = Host.Problems.Download_failed
                            Return result
                        End If
                    End If
                End If
            End If

#End Region 'Premium Link

#Region " Free Link "
        Else
            '_____________[Freeload]_____________'
            dl.Log.Add(New LogEntry(Log.Satus.Other, "Freeload"))
            fwriter.WriteLine("Freeload")
            ' A new container per call means free downloads never share cookies with the premium
            ' session or with each other.
            cookies = New Net.CookieContainer

            ' Sende GET-Request
            result2 = Http.SendMore(dl.Url.DecryptSecureString, "", Http.HTTPMethod.GET, "", "", False, True, cookies, True)

            ' filecontrol is reused below as a countdown value and as a string index, so it is
            ' reset before each use.
            filecontrol = 0
            Dim htmlshort As String = ""
            Try
                html = result2.Html.Substring(result2.Html.IndexOf("<body>"))
                htmlshort = html.Substring(0, html.IndexOf("Footer"))
                fwriter.WriteLine("HTML ----------------------------------------------------")
                fwriter.WriteLine(htmlshort)
                fwriter.WriteLine("HTML END ------------------------------------------------")
                fwriter.Flush()
            Catch ex As Exception
                fwriter.WriteLine("EX: log 1")
                fwriter.WriteLine(ex.ToString)
                fwriter.Flush()
            End Try
            ' The presence of a fast-link anchor on the first page selects the fast path. Its
            ' absence selects the captcha-and-countdown path.
            If result2.Html.Contains("download_fast_link") Then
                '_____________[FASTDOWNLOAD]_____________'
                fwriter.WriteLine("NOTE: Fastdownload!")
                fwriter.Flush()

                ' Get URL
                match = Text.RegularExpressions.Regex.Match(result2.Html, "class=""download_fast_link"" href=""([^""]+)")

                ' HttpUtility.HtmlDecode
                link = Web.HttpUtility.HtmlDecode(match.Groups(1).Value)

                ' Falls der Download-Link nicht gefunden werden konnte
                If (link = Nothing) Or (link = "") Then
                    ' A failed regex match leaves Groups(1).Value empty, so this branch also
                    ' covers pages without the anchor.
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Can't find URL"))
                    fwriter.WriteLine("Can't find URL")
                    fwriter.Flush()
                    result.Problem = Host.Problems.FileNotFound
                    Return result
                Else
                    fwriter.WriteLine("Link: " & link)
                    fwriter.Flush()
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Wait 12 seconds"))
                    fwriter.WriteLine("Wait 12 seconds")
                    fwriter.Flush()
                    ' WaitTo is set one second short of the actual 12-second sleep, so the
                    ' displayed countdown reaches zero just before the request is sent.
                    dl.Status.WaitTo = Date.Now.AddSeconds(12 - 1)
                    System.Threading.Thread.Sleep(12000)
                End If

                ' GET Link
                Try
                    ' The scraped href is relative, so it is prefixed with the site root before
                    ' the request.
                    link = String.Format("http://netload.in/{0}", link)
                    ' Sende GET-Request
                    result2 = Http.SendMoreTimes(link, "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, False, cookies, True)
                Catch ex As Exception
                    ' A thrown request leaves result2 as the first page's result, and the checks
                    ' below then run against that earlier response.
                    MessageBox.Show(ex.ToString)
                End Try

                ' Header
                Try
                    fwriter.WriteLine(result2.Response.Headers.ToString)
                    fwriter.Flush()
                Catch ex As Exception
                    fwriter.WriteLine("EX: header")
                    fwriter.WriteLine(ex.ToString)
                    fwriter.Flush()
                End Try

                ' Either condition routes to error handling. A transport failure is handled at the
                ' bottom of this block, and an HTML body is scanned for known messages.
                If (result2.Failure = True) Or (result2.Response.ContentType.StartsWith("text/html")) Then
                    ' Bei einem Fehler der HTTPRequest

                    Dim readstream As IO.StreamReader
                    If result2.Failure = False Then
                        fwriter.WriteLine("Received 'text/html' Header")
                        fwriter.Flush()

                        Try
                            ' Anzeigen
                            readstream = New IO.StreamReader(result2.Response.GetResponseStream())
                            result2.Html = readstream.ReadToEnd()
                            readstream.Close()
                        Catch ex As Exception
                            fwriter.WriteLine("EX: umwandeln")
                            fwriter.WriteLine(ex.ToString)
                            fwriter.Flush()
                        End Try

                        ' Code File not found
                        If result2.Html.Contains(ERROR_NOTFOUND) Then
                            fwriter.WriteLine("ERROR: File not found")
                            fwriter.Flush()
                            result.Problem = Host.Problems.FileNotFound
                            dl.Log.Add(New LogEntry(Log.Satus.Other, "File not found!", Drawing.Color.IndianRed))
                            Return result

                            ' Code Temp. not available
                        ElseIf result2.Html.Contains(ERROR_TMP_NOTAVL) Then
                            fwriter.WriteLine("ERROR: Temp. not available")
                            fwriter.Flush()
                            result.Problem = Host.Problems.TempNotAvailable
                            dl.Log.Add(New LogEntry(Log.Satus.Other, ERROR_TMP_NOTAVL, Drawing.Color.IndianRed))
                            Return result

                            ' Code Downloadlimit
                        Else
                            Try
                                ' If the countdown pattern is missing, Integer.Parse throws on the
                                ' empty group. The Catch below then sends control on to the
                                ' generic "Fastdownload failed" result.
                                filecontrol = -1
                                match = Text.RegularExpressions.Regex.Match(result2.Html, "countdown\(([\d]+),\'change\(\)\'")
                                filecontrol = Integer.Parse(match.Groups(1).Value)
                                If result2.Html.Contains(ERROR_DL_LIMIT) Or _
                                result2.Html.Contains(ERROR_DL_LIMIT) Or _
                                result2.Html.Contains("We had a reqeust with the IP") Then
                                    If filecontrol = -1 Then
                                        fwriter.WriteLine("ERROR: Parse error (4/5)")
                                        fwriter.Flush()
                                        dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (4/5)", Drawing.Color.IndianRed))
                                        result.Problem = Host.Problems.Download_failed
                                        Return result
                                    End If

                                    fwriter.WriteLine("NOTE: Downloadlimit reached!")
                                    ' Both branches reduce to the count divided by 6000 and then
                                    ' rounded, giving minutes. For example, 90000 gives 15 and
                                    ' 36000 gives 6. Math.Round uses banker's rounding, so 39000
                                    ' (6.5) becomes 6 while 45000 (7.5) becomes 8.
                                    If filecontrol > 60000 Then
                                        filecontrol = Math.Round(Math.Round(filecontrol / 6000, 2))
                                    Else
                                        filecontrol = Math.Round(Math.Round(filecontrol / 100 / 60, 2))
                                    End If
                                    fwriter.WriteLine("Reconnect Waittime: " & filecontrol.ToString)
                                    fwriter.Flush()
                                    ' DownloadAt is stored as ticks. The scheduler can use it to
                                    ' hold this host until the limit has passed.
                                    dl.Host.DownloadAt = Date.Now.AddMinutes(filecontrol).Ticks
                                    result.Problem = Host.Problems.DownloadLimitReached
                                    dl.Log.Add(New LogEntry(Log.Satus.Other, String.Format("Downloadlimit reached - Wait {0} minutes", filecontrol), Drawing.Color.IndianRed))
                                    Return result
                                End If
                            Catch ex As Exception
                                fwriter.WriteLine("EX: dl limit")
                                fwriter.WriteLine(ex.ToString)
                                fwriter.Flush()
                            End Try
                        End If

                        ' This is reached when the HTML matched none of the known messages, or
                        ' when countdown parsing threw.
                        result.Problem = Host.Problems.Download_failed
                        dl.Log.Add(New LogEntry(Log.Satus.Other, "Fastdownload failed!", Drawing.Color.IndianRed))
                        fwriter.WriteLine("ERROR: Fastdownload failed")
                        fwriter.Flush()

                        ' Zeige Quelltext bei Endung text/html
                        Try
                            If result2.Response.ContentType.StartsWith("text/html") Then
                                fwriter.WriteLine("")
                                fwriter.WriteLine("ERROR HTML-CODE:")
                                fwriter.WriteLine(result2.Html)
                                fwriter.Flush()
                            End If
                        Catch ex As Exception
                            fwriter.WriteLine("EX: error html code")
                            fwriter.Flush()
                            MessageBox.Show(ex.ToString)
                        End Try

                        fwriter.Flush()
                        Return result
                    End If
                    ' This is reached only when result2.Failure is True, because the HTML case
                    ' always returns inside the block above.
                    fwriter.WriteLine("Error: Download failed (Fastdownload @ result.failure)")
                    result.Problem = Host.Problems.Download_failed
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Download failed!", Drawing.Color.IndianRed))
                    fwriter.Flush()
                    Return result
                Else
                    ' Bei erfolgreichem Verlauf: GetResponse
                    fwriter.WriteLine("Download OK!")
                    fwriter.Flush()
                    ' On success the response stays open and unread, and the caller is responsible
                    ' for streaming and closing it.
                    result.Response = result2.Response
                    Return result
                End If
            Else
                '_____________[NORMALDOWNLOAD]_____________'
                fwriter.WriteLine("Standard Downloadlink")
                fwriter.Flush()

                ' Code File not found
                If result2.Html.Contains(ERROR_NOTFOUND) Then
                    ' On the free standard path, a temporarily unavailable file reports
                    ' Download_failed. The fast path reports TempNotAvailable for the same text.
                    result.Problem = Host.Problems.FileNotFound
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "File not found", Drawing.Color.IndianRed))
                    Return result

                    ' Code Temp. not available
                ElseIf result2.Html.Contains(ERROR_TMP_NOTAVL) Then
                    result.Problem = Host.Problems.Download_failed
                    dl.Log.Add(New LogEntry(Log.Satus.Other, ERROR_TMP_NOTAVL, Drawing.Color.IndianRed))
                    Return result
                End If


' This is the retry target for up to three extra passes when no captcha image is found. On a
' retry, result2 already holds the page fetched below, so the Free_dl link is looked up on that
' page. If the link is absent there, the pass ends with Parse error (1).
LoadAlleDivs:
                ' Create Get-Link
                match = Text.RegularExpressions.Regex.Match(result2.Html, "class=""Free_dl""><a href=""([^""]+)")

                ' HttpUtility.HtmlDecode
                link = Web.HttpUtility.HtmlDecode(match.Groups(1).Value)

                ' Bei einem Fehler
                If link = "" Then
                    fwriter.WriteLine("ERROR: Parse error (1)")
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (1)", Drawing.Color.IndianRed))
                    result.Problem = Host.Problems.Download_failed
                    Return result
                End If

                ' Sende GET-Request
                link = String.Format("http://netload.in/{0}", link)
                ' The same cookie container is sent so the site links the captcha page to this
                ' session.
                result2 = Http.SendMore(link, "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, True, cookies, True)

                ' Captcha
                filecontrol = result2.Html.IndexOf("dlownload_load_goto.gif")
                If filecontrol > -1 Then
                    Dim captchalink As String = ""
                    Dim formcode As String = ""
                    ' The numeric t parameter identifies the captcha image. It is rebuilt into the
                    ' image URL for logging and for the solver.
                    match = Text.RegularExpressions.Regex.Match(result2.Html, "share\/includes\/captcha\.php\?t\=([\d]+)")

                    captchalink = match.Groups(1).Value
                    If (captchalink = "") Then
                        fwriter.WriteLine("ERROR: Parse error (2)")
                        dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (2)", Drawing.Color.IndianRed))
                        result.Problem = Host.Problems.Download_failed
                        Return result
                    End If

                    fwriter.WriteLine(String.Format("Captcha: http://netload.in/share/includes/captcha.php?t={0}", captchalink))
                    dl.Log.Add(New LogEntry(Log.Satus.Captcha))

                    ' Captcha Recon
                    Dim captchaSolver As New captcha.Captcha(String.Format("http://netload.in/share/includes/captcha.php?t={0}", captchalink), Me.Info, cookies)
                    If captchaSolver.CheckCaptcha(0) = captcha.Captcha.Status.NoCodeFoundTryAgain Then
                        dl.Log.Add(New LogEntry(Log.Satus.Failed, "No captchacode entered", Drawing.Color.IndianRed))
                        result.Problem = Host.Problems.SolveCaptcha
                        Return result
                    End If

                    ' Get form code
                    match = Text.RegularExpressions.Regex.Match(result2.Html, "name=""file_id"" type=""hidden"" value=""([^""]+)""")

                    formcode = match.Groups(1).Value
                    If (formcode = "") Or (formcode = Nothing) Then
                        fwriter.WriteLine("ERROR: Parse error (3)")
                        dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (3)", Drawing.Color.IndianRed))
                        result.Problem = Host.Problems.Download_failed
                        Return result
                    End If

                    ' Post Daten

                    ' Sende POST-Request
                    param.Add("file_id", formcode)
                    param.Add("captcha_check", captchaSolver.Code)
                    param.Add("start", "")
                    ' SendMoreTimes is used for the POST, and its reply page carries the countdown
                    ' and the final download link.
                    result2 = Http.SendMoreTimes("http://netload.in/index.php?id=10", Http.Parameter(param), Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString, False, True, cookies, True)
                ElseIf captchaPageTries < 3 Then
                    captchaPageTries += 1
                    GoTo LoadAlleDivs
                Else
                    result.Problem = Host.Problems.Download_failed
                    Return result
                End If

                Try
                    ' The page is logged as on the first fetch. A missing marker here pops up a
                    ' message box instead of being skipped silently.
                    html = result2.Html.Substring(result2.Html.IndexOf("<body>"))
                    htmlshort = html.Substring(0, html.IndexOf("Footer"))
                    fwriter.WriteLine("HTML 2 ----------------------------------------------------")
                    fwriter.WriteLine(htmlshort)
                    fwriter.WriteLine("HTML 2 END ------------------------------------------------")
                    fwriter.Flush()
                Catch ex As Exception
                    MessageBox.Show("log 2")
                End Try

                ' Code Temp. not available
                If result2.Html.Contains(ERROR_TMP_NOTAVL) Then
                    result.Problem = Host.Problems.Download_failed
                    dl.Log.Add(New LogEntry(Log.Satus.Other, ERROR_TMP_NOTAVL, Drawing.Color.IndianRed))
                    Return result

                    ' Code Captcha incorrect
                ElseIf result2.Html.Contains("forgot the security code") Then
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Wrong captchacode", Drawing.Color.IndianRed))
                    result.Problem = Host.Problems.SolveCaptcha
                    Return result
                End If
                filecontrol = -1
                ' The countdown value is taken from the page script. Unlike the fast path, a
                ' failed match is checked through Success instead of letting Parse throw.
                match = Text.RegularExpressions.Regex.Match(result2.Html, "countdown\(([\d]+),\'change\(\)\'")
                If match.Success Then filecontrol = Integer.Parse(match.Groups(1).Value)
                If filecontrol = -1 Then
                    fwriter.WriteLine("ERROR: Parse error (4)")
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (4)", Drawing.Color.IndianRed))
                    result.Problem = Host.Problems.Download_failed
                    Return result
                End If
                If result2.Html.Contains(ERROR_DL_LIMIT) Or result2.Html.Contains("We had a reqeust with the IP") Then
                    ' Anderer Code Downloadlimit
                    fwriter.WriteLine("NOTE: Downloadlimit reached!")
                    If filecontrol > 60000 Then
                        filecontrol = Math.Round(Math.Round(filecontrol / 6000, 2))
                    Else
                        filecontrol = Math.Round(Math.Round(filecontrol / 100 / 60, 2))
                    End If
                    fwriter.WriteLine("Reconnect Waittime: " & filecontrol.ToString)
                    fwriter.Flush()
                    dl.Host.DownloadAt = Date.Now.AddMinutes(filecontrol).Ticks
                    result.Problem = Host.Problems.DownloadLimitReached
                    dl.Log.Add(New LogEntry(Log.Satus.Other, String.Format("Downloadlimit reached - Wait {0} minutes", filecontrol), Drawing.Color.IndianRed))
                    Return result
                ElseIf filecontrol > 2000 Then
                    Dim waittime As Integer = Math.Ceiling((filecontrol - 10) / 6000)
                    dl.Log.Add(New LogEntry(Log.Satus.Wait, " Wait " & waittime.ToString & " minutes", Drawing.Color.IndianRed))
                    dl.Status.WaitTo = Date.Now.AddMinutes(waittime)
                    dl.Host.DownloadAt = Date.Now.AddMinutes(waittime).Ticks
                    result.Problem = Host.Problems.DownloadLimitReached
                    Return result
                ElseIf filecontrol <= 2000 Then

                    ' Use normal Download

                    ' Waiting for Download
                    filecontrol = Math.Ceiling((filecontrol - 10) / 100)
                    dl.Status.Start = Date.Now
                    dl.Status.WaitTo = Date.Now.AddSeconds(filecontrol)
                    dl.Log.Add(New LogEntry(Log.Satus.Countdown, filecontrol.ToString & " sec."))
                End If
                fwriter.WriteLine("Downloadwaittime: " & filecontrol.ToString)

                ' Downloadurl raussuchen
                match = Text.RegularExpressions.Regex.Match(result2.Html, "class=""Orange_Link"" href=""([^""]+)")

                downloadurl = match.Groups(1).Value
                If downloadurl = "" Then
                    fwriter.WriteLine("ERROR: Parse error (5)") : dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (5)", Drawing.Color.IndianRed))
                    result.Problem = Host.Problems.Download_failed : Return result
                End If
                fwriter.WriteLine("Downloadurl: " & downloadurl)
                fwriter.Flush()

                ' The thread blocks for the countdown plus a 2-second margin, for example (20 + 2)
                ' * 1000 = 22000 ms. This happens only on the short-countdown path, because the
                ' other two cases have already returned.
                System.Threading.Thread.Sleep((filecontrol + 2) * 1000)

                ' Sende Download GET-Request
                result2 = Http.SendMoreTimes(downloadurl, "", Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, False, cookies, True)

                ' Bei einem Fehler der HTTPRequest
                If result2.Failure = True Then
                    fwriter.WriteLine("Error: Download failed (result.failure)")
                    fwriter.Flush()
                    result.Problem = Host.Problems.Download_failed
                    dl.Log.Add(New LogEntry(Log.Satus.Other, "Download failed (rf)", Drawing.Color.IndianRed))
                    Return result

                ElseIf result2.Response.ContentType.StartsWith("text/html") Then
                    ' Bei einem Fehler (Übersetzung mit html & href)
                    fwriter.WriteLine("Wrong Contenttyp: text/html ----------------------------------------")
                    fwriter.WriteLine(result2.Response.Headers.ToString)
                    fwriter.WriteLine("Wrong Contenttyp: text/html ----------------------------------------")
                    ' Wrong_Content is set first so that it becomes the result if none of the
                    ' known messages below matches. Control then reaches the UNKNOWN ERROR log and
                    ' the final Return.
                    result.Problem = Host.Problems.Wrong_Content

                    ' Anzeigen
                    Dim readstream As New IO.StreamReader(result2.Response.GetResponseStream())
                    result2.Html = readstream.ReadToEnd()
                    readstream.Close()
                    Try
                        html = result2.Html.Substring(result2.Html.IndexOf("<body>"))
                        htmlshort = html.Substring(0, html.IndexOf("Footer"))
                        fwriter.WriteLine("ERROR HTML ----------------------------------------------------")
                        fwriter.WriteLine(htmlshort)
                        fwriter.WriteLine("ERROR HTML END ------------------------------------------------")
                    Catch ex As Exception
                        MessageBox.Show("log 3")
                    End Try

                    ' Code File not found
                    If result2.Html.Contains(ERROR_NOTFOUND) Then
                        fwriter.WriteLine("ERROR: File not found")
                        result.Problem = Host.Problems.FileNotFound
                        dl.Log.Add(New LogEntry(Log.Satus.Other, "File not found!", Drawing.Color.IndianRed))
                        Return result

                        ' Code Temp. not available
                    ElseIf result2.Html.Contains(ERROR_TMP_NOTAVL) Then
                        fwriter.WriteLine("ERROR: Temp. not available")
                        result.Problem = Host.Problems.TempNotAvailable
                        dl.Log.Add(New LogEntry(Log.Satus.Other, ERROR_TMP_NOTAVL, Drawing.Color.IndianRed))
                        Return result

                        ' Code Downloadlimit
                    ElseIf result2.Html.Contains(ERROR_DL_LIMIT) Or result2.Html.Contains(ERROR_DL_LIMIT) Or result2.Html.Contains("We had a reqeust with the IP") Then
                        filecontrol = -1
                        match = Text.RegularExpressions.Regex.Match(result2.Html, "countdown\(([\d]+),\'change\(\)\'")
                        If match.Success Then filecontrol = Integer.Parse(match.Groups(1).Value)
                        If filecontrol = -1 Then
                            fwriter.WriteLine("ERROR: Parse error (4)")
                            dl.Log.Add(New LogEntry(Log.Satus.Other, "Parse error (4)", Drawing.Color.IndianRed))
                            result.Problem = Host.Problems.Download_failed
                            Return result
                        End If

                        ' Anderer Code Downloadlimit
                        fwriter.WriteLine("NOTE: Downloadlimit reached!")
                        If filecontrol > 60000 Then
                            filecontrol = Math.Round(Math.Round(filecontrol / 6000, 2))
                        Else
                            filecontrol = Math.Round(Math.Round(filecontrol / 100 / 60, 2))
                        End If
                        fwriter.WriteLine("Reconnect Waittime: " & filecontrol.ToString)
                        fwriter.Flush()
                        dl.Host.DownloadAt = Date.Now.AddMinutes(filecontrol).Ticks
                        result.Problem = Host.Problems.DownloadLimitReached
                        dl.Log.Add(New LogEntry(Log.Satus.Other, String.Format("Downloadlimit reached - Wait {0} minutes", filecontrol), Drawing.Color.IndianRed))
                        Return result
                    End If
                Else
                    ' Bei erfolgreichem Verlauf: GetResponse
                    fwriter.WriteLine("Download OK!")
                    fwriter.Flush()
                    filestream.Flush()
                    result.Response = result2.Response
                    Return result
                End If

                ' This is reached only when an HTML reply from the download URL matched no known
                ' message. The result still carries Wrong_Content.
                fwriter.WriteLine("UNKNOWN ERROR")
                fwriter.Flush()

            End If
        End If
#End Region 'Free Link

        Return result
    End Function

    ''' <summary>
    ''' The lock serializes logins, so downloads that share this instance never post credentials at
    ''' the same time. A premium login is attempted only while logged_in is False. Whatever the
    ''' outcome, dl.Cookie ends up pointing at the shared Http.cookie container, and GetReponse's
    ''' premium requests use it.
    ''' </summary>
    Public Overrides Sub Login(ByVal dl As Plugin.Download)
        SyncLock Me
            If dl.Package.Options.Type = Host.Type.Premium And Me.logged_in = False Then

                ' NameValueCollection
                ' Schlüssel > Name | Value > Wert
                Dim post As New Specialized.NameValueCollection
                Dim html As Http.Result

                ' Zurücksetzen
                dl.Cookie = New Net.CookieContainer
                ' Both containers are replaced so that a fresh login never carries cookies over
                ' from an earlier session.
                Http.cookie = New Net.CookieContainer

                If Me.logged_in = False Then
                    ' The credentials come from the plugin settings under the "username" and
                    ' "passwort" keys. An empty username skips the POST, and logged_in stays
                    ' False.
                    If CType(Me.Info.Settings, Specialized.NameValueCollection)("username") <> "" Then
                        post.Add("txtuser", CType(Me.Info.Settings, Specialized.NameValueCollection)("username"))
                        post.Add("txtpass", CType(Me.Info.Settings, Specialized.NameValueCollection)("passwort"))
                        post.Add("txtcheck", "login")
                        post.Add("txtlogin", "")

                        ' Sende POST-Request
                        html = Http.SendMore("http://netload.in/index.php", Http.Parameter(post), Http.HTTPMethod.POST, "", "", False, True, Http.cookie, True)
                        ' A reply that is not HTML is retried once after a 2-second pause. A
                        ' second non-HTML reply leaves logged_in False and exits before the cookie
                        ' hand-off at the end of the lock.
                        If html.Response.ContentType <> "text/html" Then
                            ' Falls kein HTML zurückgegeben wird, ist der Server wohl dicht.
                            System.Threading.Thread.Sleep(2000)
                            ' Sende POST-Request
                            html = Http.SendMore("http://netload.in/index.php", Http.Parameter(post), Http.HTTPMethod.POST, "", "", False, True, Http.cookie, True)
                            If html.Response.ContentType <> "text/html" Then
                                logged_in = False
                                Exit Sub
                            End If
                        End If

                        ' Check account
                        If (html.Html.Contains("InPage_Error""><b>this account") And html.Html.Contains("was locked.")) Or (html.Html.Contains("Dieser Account wurde am") And html.Html.Contains("gesperrt.")) Then
                            Me.logged_in = False
                            dl.Log.Add(New LogEntry(Log.Satus.Other, "Login failed - Account is locked", Drawing.Color.IndianRed))
                        End If

                        ' The presence of control.tpl in the reply is the sole success signal.
                        If html.Html.Contains("control.tpl") Then
                            logged_in = True
                        Else
                            logged_in = False
                        End If
                    End If
                End If
            End If

            ' Cookies übernehmen
            dl.Cookie = Http.cookie
        End SyncLock
    End Sub

    ''' <summary>
    ''' True until ParseFileName sees a not-found or unavailable page. After that it keeps the
    ''' result of the latest ParseFileName call on this instance.
    ''' </summary>
    Dim online_status As Boolean = True

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        ' No request is made here. The answer is whatever ParseFileName last stored.
        Return online_status
    End Function

    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function

    ''' <summary>
    ''' Fetches the file page, records availability in online_status, and extracts a display name.
    ''' When the page or the request fails, the part of the URL after "datei" is returned instead.
    ''' An unavailable page returns the URL unchanged.
    ''' </summary>
    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim filename As String = url
        Dim html As String = ""

        Try

            ' Sende GET-Request
            Dim cookies As New Net.CookieContainer
            Dim result As Http.Result = Http.SendMore(url, "", Http.HTTPMethod.GET, "", url, False, True, cookies, True)

            If result.Html.Contains(ERROR_NOTFOUND) Or result.Html.Contains(ERROR_NOTFOUND) Or result.Html.Contains(ERROR_TMP_NOTAVL) Then
                Me.online_status = False
                Return url
            Else
                Me.online_status = True
            End If

            If result.Html.IndexOf("dl_first_filename"">") > -1 Then
                ' The +24 skips the 19-character marker plus five more characters. The name then
                ' runs up to the next "<span".
                html = result.Html.Substring(result.Html.IndexOf("dl_first_filename"">") + 24)
                filename = html.Substring(0, html.IndexOf("<span"))
            Else
                ' The fallback takes the letters, digits, underscores and hyphens that follow
                ' "datei" in the URL, and gives an empty string if there is no such part.
                Dim match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(url, "datei([0-9a-zA-Z_-]+)")
                filename = match.Groups(1).Value
            End If

            Return filename
        Catch ex As Exception
        End Try

        ' Reached only when the request or the parsing threw, and it uses the same URL fallback as
        ' above.
        Dim match2 As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(url, "datei([0-9a-zA-Z_-]+)")
        Return match2.Groups(1).Value
    End Function

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            ' The integer is converted implicitly to the String type that the property declares.
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return 15
        End Get
    End Property
End Class
