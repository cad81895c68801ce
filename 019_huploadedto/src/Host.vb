' Turns a hoster page link into an HTTP response that the host framework can stream as a file, by
' scraping the page HTML for error messages, a form action and a wait time. For premium packages,
' Login runs first. It stores an auth cookie in the download's cookie container and sets the
' shared logged_in flag, and GetReponse checks that flag before taking the premium path.
' ParseFileName fetches the page without cookies, derives a name from the title or the URL, and
' sets online_check. CheckOnline only returns that flag, so its answer depends on an earlier
' ParseFileName call. Most steps also write diagnostic lines to a log file opened when the
' instance is created.
Imports System.Net
Imports System.IO
Imports System.Collections.Specialized


''' <summary>
''' Instance fields hold the log stream and two flags shared by all calls, so results on one
''' instance depend on the order in which Login, ParseFileName, CheckOnline and GetReponse run.
''' </summary>
<System.Serializable()> Public Class Host
    Inherits Plugin.Host


#Region " Declarations "
    ''' <summary>
    ''' Matched with Contains against page HTML and reused as the log text shown to the user.
    ''' </summary>
    Const ERROR_NOTFOUND_or_ABUSED = "File has been removed"
    Const ERROR_NOTEXIST = "File doesn't exist"
    ''' <summary>
    ''' Only matched as a substring; the user sees a separate log text.
    ''' </summary>
    Const ERROR_ALREADY = "already downloading a file"
    ''' <summary>
    ''' FileMode.Create truncates any earlier log whenever an instance is built, and
    ''' FileShare.ReadWrite lets other handles open the file meanwhile. If the relative "log" folder
    ''' is missing, construction throws.
    ''' </summary>
    Dim logger As New FileStream("log/uploadedto_log.txt", FileMode.Create, FileAccess.Write, FileShare.ReadWrite)
    ''' <summary>
    ''' StreamWriter buffers its output, which is why most messages are followed by Flush; lines
    ''' without a later Flush may stay in memory.
    ''' </summary>
    Dim writer As New StreamWriter(logger)
    ''' <summary>
    ''' Starts True, so CheckOnline reports online until ParseFileName decides otherwise.
    ''' </summary>
    Dim online_check As Boolean = True
    ''' <summary>
    ''' Starts True, so the premium branch runs even if Login was never called; only a "Login
    ''' failed!" page sets it False, and a Login exception leaves it unchanged.
    ''' </summary>
    Dim logged_in As Boolean = True
#End Region


    ''' <summary>
    ''' Success paths keep Problem at UnknownError and attach the file Response. Every other exit
    ''' sets a specific Problem and leaves Response unset.
    ''' </summary>
    Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result


        Dim result As New Plugin.Host.Result
        Dim result2 As Plugin.Http.Result
        result.Problem = Host.Problems.UnknownError
        Dim resr As IO.StreamReader = Nothing

        dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Info))

        
        'IF FREE AND PREMIUM DATA ARE NOTHING THAN FREE

        If dl.Package.Options.Type = Host.Type.Premium AndAlso CType(Info.Settings, NameValueCollection)("username") = "" And CType(Info.Settings, NameValueCollection)("passwort") = "" Then
            ' Premium was requested but both credential settings are empty. The package option
            ' itself is switched to Free, so this and later calls for the package use the free
            ' path.
            dl.Package.Options.Type = Host.Type.Free
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "No Premiumdata found", System.Drawing.Color.IndianRed))
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Freeload"))
            writer.WriteLine("-- No Premiumdata found")
        End If


        ' The free path fetches the page, checks for error texts, cuts out the form's action URL
        ' and the seconds counter, sleeps for that time, then requests the file.
        If dl.Package.Options.Type = Host.Type.Free Then  '########## FREEDOWNLOAD ######################################

            writer.WriteLine("-- Downloadtyp: Free")
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Freedownload"))

            '########## DIRECT DL? ########################################################################################

            If Not dl.Url.DecryptSecureString.Contains("http://") Then

                Dim correctedUrl As String = ""

                Try

                    correctedUrl = "http://" & dl.Url.DecryptSecureString
                    writer.WriteLine("Wrong URI-Format: " & dl.Url.DecryptSecureString)
                    writer.Flush()
                Catch ex As Exception
                    result.Problem = Host.Problems.NoDownload
                    writer.WriteLine(">>> Error: Can not correct URI-Format <<<")
                    writer.Flush()
                    Return result
                End Try

                result2 = Plugin.Http.SendMoreTimes(correctedUrl, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True)

            Else

                result2 = Plugin.Http.SendMoreTimes(dl.Url.DecryptSecureString, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True)

            End If


            '########## CHECK THE RESPONSE ################################################################################

            If Not result2.Response.ContentType.StartsWith("text/html") OrElse result2.Failure OrElse result2.Response.StatusCode = HttpStatusCode.NotFound Then

                ' A non-HTML content type, a failed request or a 404 all end here as InvalidURL,
                ' before any HTML is parsed.
                result.Problem = Host.Problems.InvalidURL
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Ungültige URL", System.Drawing.Color.IndianRed))
                Return result

            End If

            Try

            Catch ex As Exception
                writer.WriteLine("Can not read HTML Code")
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Can not read HTML Code", System.Drawing.Color.IndianRed))
            End Try

            '########## FileOnline check and filename? ####################################################################

            Try   '## If <error>
                ' The checks run in a fixed order (removed, not existing, traffic exceeded,
                ' already downloading) and the first match wins. If none matches, parsing
                ' continues below.
                If result2.Html.Contains(ERROR_NOTFOUND_or_ABUSED) Then
                    result.Problem = Host.Problems.Offline
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, ERROR_NOTFOUND_or_ABUSED, System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> File has been removed <<<")
                    writer.Flush()
                    Return result
                ElseIf result2.Html.Contains(ERROR_NOTEXIST) Then
                    result.Problem = Host.Problems.Offline
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, ERROR_NOTEXIST, System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> File doesn't exist <<<")
                    writer.Flush()
                    Return result
                ElseIf result2.Html.Contains("Your Free-Traffic is exceeded!") Then 'Free-Traffic is exceeded! (Or wait 183 minutes or get premium access)

                    Dim waittime As String = ""

                    ' "(Or wait " is 9 characters long, so for "...(Or wait 183 minutes..." the
                    ' cut leaves "183 minutes...". The text up to " m" is "183", and DownloadAt
                    ' becomes now plus 183 minutes, in ticks.
                    result2.Html = result2.Html.Substring(result2.Html.IndexOf("(Or wait ") + 9)

                    waittime = result2.Html.Substring(0, result2.Html.IndexOf(" m"))
                    dl.Host.DownloadAt = Date.Now.AddMinutes(Double.Parse(waittime)).Ticks

                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, String.Format("Free-Trafficlimit reached - Wait {0} min", waittime), System.Drawing.Color.IndianRed))
                    writer.WriteLine(String.Format(">>> Free-Trafficlimit reached - Wait {0} min <<<", waittime))
                    writer.Flush()

                    result.Problem = Host.Problems.TrafficLimit


                    Return result


                ElseIf result2.Html.Contains(ERROR_ALREADY) Then 'Thank for using uploaded.to. You'r already downloading something. Get premium for faster downloads and unlimited downloadsize!
                    ' A parallel download is retried 30 seconds from now and reported as
                    ' DownloadLimit rather than TrafficLimit.
                    dl.Host.DownloadAt = Date.Now.AddSeconds(30).Ticks
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "You are already downloading a file!", System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> You are already downloading a file! <<<")
                    writer.Flush()
                    result.Problem = Host.Problems.DownloadLimit
                    Return result
                End If
            Catch ex As Exception
                ' A failure while matching messages is only logged; the method still goes on to
                ' extract the link.
                writer.WriteLine("Exception: Messagecheck")
                writer.WriteLine(ex.ToString)
                writer.Flush()

            End Try

            Dim dlink As String = ""


            '########## DOWNLOAD ##########################################################################################

            result2.Html = result2.Html.Substring(result2.Html.IndexOf("method=""post"" action=""http") + 22)
            dlink = result2.Html.Substring(0, result2.Html.IndexOf(""">"))

            '############################################################################################################

            If Not dlink.Contains("http://") Then
                writer.WriteLine("Wrong URL Pattern")
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Wrong URL Pattern", System.Drawing.Color.IndianRed))
                result.Problem = Host.Problems.LinkInvalid
                Return result
            End If


            Dim waits As String = ""

            ' "var secs = " is 11 characters long, so for "var secs = 30;" waits becomes "30".
            ' This works only if the counter appears after the form in the page, because Html was
            ' trimmed above.
            result2.Html = result2.Html.Substring(result2.Html.IndexOf("var secs = ") + 11)
            waits = result2.Html.Substring(0, result2.Html.IndexOf(";"))


            ' With waits "30", WaitTo is 31 seconds ahead and the thread blocks for 31000 ms. The
            ' caller's thread is held for the whole wait.
            dl.Status.Start = Date.Now
            dl.Status.WaitTo = Date.Now.AddSeconds(CType(waits, Double) + 1)
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, String.Format("Waittime: {0} seconds", CType(waits, Double) + 2)))
            System.Threading.Thread.Sleep(CType((CType(waits, Double) + 1) * 1000, Integer))

            ' The extracted link is requested with the same cookies, and the page URL is passed as
            ' an extra argument. Its response is handed back as the download stream unless it
            ' reports a failure.
            result2 = Plugin.Http.SendMoreTimes(dlink, "", Plugin.Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)

            '########## CHECK THE RESPONSE ################################################################################

            If Not result2.Failure Then
                ' Both the writer and the underlying FileStream are flushed before the live
                ' response is returned.
                writer.WriteLine("Download OK")
                writer.Flush()
                logger.Flush()
                result.Problem = Host.Problems.UnknownError

                result.Response = result2.Response
                Return result
            End If


            ' A failed request that still returned HTML is read and matched against the same
            ' messages as the page check. Any other content type only has its headers logged.
            If result2.Response.ContentType.StartsWith("text/html") Then

                ' The reader is closed right after reading, and the body is kept in Html for
                ' matching.
                resr = New StreamReader(result2.Response.GetResponseStream)

                result2.Html = resr.ReadToEnd
                resr.Close()

                If result2.Html.Contains(ERROR_NOTFOUND_or_ABUSED) Then
                    result.Problem = Host.Problems.Offline
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, ERROR_NOTFOUND_or_ABUSED, System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> File has been removed <<<")
                    writer.Flush()
                    Return result
                ElseIf result2.Html.Contains(ERROR_NOTEXIST) Then
                    result.Problem = Host.Problems.Offline
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, ERROR_NOTEXIST, System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> File doesn't exist <<<")
                    writer.Flush()
                    Return result
                ElseIf result2.Html.Contains("Your Free-Traffic is exceeded!") Then 'Free-Traffic is exceeded! (Or wait 183 minutes or get premium access)

                    Dim waittime As String = ""

                    ' The same minute-parsing as on the first page, for example "(Or wait 45
                    ' minutes" gives 45 minutes until DownloadAt.
                    result2.Html = result2.Html.Substring(result2.Html.IndexOf("(Or wait ") + 9)

                    waittime = result2.Html.Substring(0, result2.Html.IndexOf(" m"))
                    dl.Host.DownloadAt = Date.Now.AddMinutes(Double.Parse(waittime)).Ticks

                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, String.Format("Free-Trafficlimit reached - Wait {0} min", waittime), System.Drawing.Color.IndianRed))
                    writer.WriteLine(String.Format(">>> Free-Trafficlimit reached - Wait {0} min <<<", waittime))
                    writer.Flush()

                    result.Problem = Host.Problems.TrafficLimit


                    Return result


                ElseIf result2.Html.Contains(ERROR_ALREADY) Then 'Thank for using uploaded.to. You'r already downloading something. Get premium for faster downloads and unlimited downloadsize!
                    dl.Host.DownloadAt = Date.Now.AddSeconds(30).Ticks
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "You are already downloading a file!", System.Drawing.Color.IndianRed))
                    writer.WriteLine(">>> You are already downloading a file! <<<")
                    writer.Flush()
                    result.Problem = Host.Problems.DownloadLimit
                    Return result
                Else
                    ' Unrecognised HTML is written in full to the log so the page can be inspected
                    ' later.
                    writer.WriteLine("UNKNOWN ERROR:")
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Unknown error", System.Drawing.Color.IndianRed))
                    writer.WriteLine(result2.Html)
                    writer.Flush()
                    result.Problem = Host.Problems.LinkInvalid
                    Return result
                End If


            Else
                writer.WriteLine("UNKNOWN ERROR [2]:")
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Unknown error [2]", System.Drawing.Color.IndianRed))
                ' The headers are written inside a Try so that a failing Response still reaches
                ' the LinkInvalid result.
                Try
                    writer.WriteLine(result2.Response.Headers.ToString)
                Catch ex As Exception
                    writer.WriteLine("Can not write headerlog")
                End Try

                writer.Flush()
                result.Problem = Host.Problems.LinkInvalid
                Return result
            End If


        ElseIf dl.Package.Options.Type = Host.Type.Premium And logged_in = True Then  '################ PREMIUMDOWNLOAD #######################

            ' The premium path is reached only with logged_in True. It uses SendMore instead of
            ' SendMoreTimes and disables partial content for this download.
            writer.WriteLine("-- Downloadtyp: Premium")
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Premiumdownload"))
            dl.PartialContent = False

            If Not dl.Url.DecryptSecureString.Contains("http://") Then

                Dim correctedUrl As String = ""

                Try

                    correctedUrl = "http://" & dl.Url.DecryptSecureString
                    writer.WriteLine("Wrong URI-Format: " & dl.Url.DecryptSecureString)
                    writer.Flush()
                Catch ex As Exception
                    result.Problem = Host.Problems.NoDownload
                    writer.WriteLine(">>> Error: Can not correct URI-Format <<<")
                    writer.Flush()
                    Return result
                End Try

                result2 = Plugin.Http.SendMore(correctedUrl, "", Plugin.Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)

            Else

                result2 = Plugin.Http.SendMore(dl.Url.DecryptSecureString, "", Plugin.Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)

            End If

            ' With a valid auth cookie the first GET may already deliver the file. Either content
            ' type means the response is returned as the download.
            If result2.Response.Headers.Get("Content-Type") = "application/octet-stream" Or result2.Response.Headers.Get("Content-Type") = "application/force-download" Then
                writer.WriteLine("Directdownload!")
                writer.Flush()

                result.Problem = Host.Problems.UnknownError

                result.Response = result2.Response
                Return result
            End If

            writer.WriteLine("> Content-Type: " & result2.Response.Headers.Get("Content-Type").ToString)

            Try
                ' Otherwise the body is HTML that holds the form leading to the file; a read error
                ' ends as LinkInvalid.
                resr = New StreamReader(result2.Response.GetResponseStream)
                result2.Html = resr.ReadToEnd
                resr.Close()
            Catch ex As Exception
                writer.WriteLine("Can not get HTML Code (Streamreader)")
                result.Problem = Host.Problems.LinkInvalid
                Return result
            End Try

            ' Any exception during the form parsing or the second request is logged together with
            ' the current HTML and ends as NoDownload.
            Try 'Try..Catch = Retardcheck
                '########## DIRECT DL# ########################################################################################

                Dim weiter As String = ""


                ' Adding 8 skips `action="`, so for `action="/file/abc/dl">` the value weiter
                ' becomes "/file/abc/dl", cut at the closing `">`.
                result2.Html = result2.Html.Substring(result2.Html.IndexOf("action=""/file") + 8)
                weiter = result2.Html.Substring(0, result2.Html.IndexOf(""">"))

                If weiter.Contains(".uploaded.to/dl") Then
                    result2 = Plugin.Http.SendMore(weiter, "", Plugin.Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)
                Else
                    result2 = Plugin.Http.SendMore("http://uploaded.to" & weiter, "", Plugin.Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)
                End If

                ' The same check as for the first response: these content types mean the file
                ' itself arrived.
                If result2.Response.Headers.Get("Content-Type") = "application/octet-stream" Or result2.Response.Headers.Get("Content-Type") = "application/force-download" Then
                    writer.WriteLine("Directdownload! [2]")
                    writer.Flush()

                    result.Problem = Host.Problems.UnknownError

                    result.Response = result2.Response
                    Return result
                End If


                ' An HTML answer to the POST means no file was delivered, and it is reported as
                ' LinkInvalid.
                If result2.Response.ContentType.StartsWith("text/html") Then
                    writer.WriteLine("Error: Wrong Content-Type = text/html")
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Wrong Content-Type", System.Drawing.Color.IndianRed))
                    writer.WriteLine(result2.Html)
                    result.Problem = Host.Problems.LinkInvalid
                    Return result
                Else
                    ' Any other content type also ends as LinkInvalid, and either the body or the
                    ' headers are logged.
                    writer.WriteLine("Downloaderror")
                    dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Downloaderror", System.Drawing.Color.IndianRed))
                    If result2.Failure = False And (result2.Html <> "") Or result2.Html <> Nothing Then
                        writer.WriteLine(result2.Html)
                    Else
                        writer.WriteLine("result.failure oder anderen Fehler")
                        writer.WriteLine(result2.Response.Headers.ToString)
                    End If
                    result.Problem = Host.Problems.LinkInvalid
                    Return result
                End If

            Catch ex As Exception
                writer.WriteLine("Exception: Download @ result.Response.ContentType.StartsWith(""text/html"") ")
                writer.WriteLine(ex.ToString)
                writer.WriteLine("---------------------------------------")
                writer.WriteLine(result2.Html)
                dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Exception", System.Drawing.Color.IndianRed))
                result.Problem = Host.Problems.NoDownload
                Return result
            End Try
            '########## CHECK THE RESPONSE ################################################################################
        Else 'SONSTIGE ANSONSTEN

            ' Reached when the premium type meets logged_in False, or when the type is neither
            ' Free nor Premium.
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.Wait, "Can't download with Premiumaccount", System.Drawing.Color.IndianRed))
            writer.WriteLine("-- Loginstatus: " & logged_in)
            result.Problem = Host.Problems.LinkInvalid
            Return result
        End If

    End Function

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            ' The integer is converted implicitly, so the property yields the string "1", allowing
            ' one free download at a time.
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return -1
        End Get
    End Property

    ''' <summary>
    ''' Premium only: the method posts the credentials, copies the auth value from Set-Cookie into a
    ''' fresh cookie container, then loads a second page to decide logged_in. Free packages get no
    ''' cookies here.
    ''' </summary>
    Overrides Sub Login(ByVal dl As Plugin.Download)

        If dl.Package.Options.Type = Host.Type.Premium Then

            Dim data As New NameValueCollection
            Dim authToken As String

            data.Add("email", CType(Info.Settings, NameValueCollection)("username"))
            data.Add("password", CType(Info.Settings, NameValueCollection)("passwort"))
            ' A new container replaces any earlier cookies, so only this login's cookies go with
            ' later requests.
            dl.Cookie = New CookieContainer

            authToken = ""

            Try
                Dim result As Plugin.Http.Result = Plugin.Http.SendMore("https://uploaded.to/login", Plugin.Http.Parameter(data), Plugin.Http.HTTPMethod.POST, "", "", False, True, dl.Cookie, False)
                ' For a header "auth=abc123; path=/", the cut after "auth=" (5 characters) gives
                ' "abc123; path=/", and the text before ";" is "abc123". A header without "auth="
                ' or ";" throws, and the catch below logs it.
                authToken = result.Response.Headers.Item("Set-Cookie").Substring(result.Response.Headers.Item("Set-Cookie").IndexOf("auth=") + 5)
                authToken = authToken.Substring(0, authToken.IndexOf(";"))
                dl.Cookie.Add(New Cookie("auth", authToken, "/", "uploaded.to"))

                result = Plugin.Http.SendMore("https://uploaded.to/login?coo=1", "", Plugin.Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True)
                ' Only this page check changes logged_in; the result of the POST itself is not
                ' tested.
                If result.Html.Contains("Login failed!") Then
                    writer.WriteLine("-- Login failed")
                    writer.WriteLine(result.Html)
                    logged_in = False
                Else
                    writer.WriteLine("-- Login OK")
                    logged_in = True
                End If
            Catch ex As Exception
                writer.WriteLine("-- Login Ex")
                writer.WriteLine(ex.ToString)
            End Try

        Else

            writer.WriteLine("No Login -> Downloadtyp: Free")

        End If

    End Sub

    ''' <summary>
    ''' Returns whatever the last ParseFileName call stored; the argument is not used.
    ''' </summary>
    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return online_check
    End Function

    Overrides Function ParseUrl(ByRef url As String) As String
        ' The URL is returned unchanged, and the ByRef parameter is not modified.
        Return url
    End Function

    Overrides Function ParseFileName(ByRef url As String) As String

        Dim name As String = ""

        ' The page is fetched without a cookie container, so this step never uses the premium
        ' session.
        Dim result As Plugin.Http.Result = Plugin.Http.SendMore(url, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, Nothing, True)

        If result.Html.Contains(ERROR_NOTFOUND_or_ABUSED) Or result.Html.Contains(ERROR_NOTEXIST) Then
            name = url.Substring(url.LastIndexOf("/") + 1)
            online_check = False
            Return name
        End If

        Try
            ' Without the download form the name falls back to the last URL segment, but the file
            ' still counts as online.
            If Not result.Html.Contains("name=""download_form""") Then
                name = url.Substring(url.LastIndexOf("/") + 1)
            Else

                ' The name is the title text after "<title>" (7 characters) up to the first " .",
                ' so "<title>a.zip . x" gives "a.zip".
                name = result.Html.Substring(result.Html.IndexOf("<title>") + 7)

                name = name.Substring(0, name.IndexOf(" ."))

            End If

            online_check = True
        Catch ex As Exception
            ' If the title cut fails, the whole URL becomes the name and CheckOnline will report
            ' offline.
            name = url
            online_check = False
        End Try

        Return name

    End Function

End Class
