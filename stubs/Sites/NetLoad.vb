' Stand-in for netload.in: http://netload.in/dateiID.htm
' A free download goes through the Free_dl link to a captcha page; the right code answers a
' countdown (in hundredths of a second) and the download link. The premium account logs in at
' index.php (a cookie); with it, the file's link answers the file itself.
Public Class NetLoad
    Inherits Site

    ''' <summary>A page of the site, with the footer that every page has.</summary>
    Private Shared Function NetLoadPage(ByVal title As String, ByVal body As String) As Response
        Return Page(title, body & vbLf & "<div id=""Footer"">netload.in</div>")
    End Function

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("get/") Then Return Release(request.Path.Substring(4))
        If request.Path = "share/includes/captcha.php" Then Return CaptchaImage()
        If request.Path = "index.php" AndAlso request.Form("txtcheck") = "login" Then
            Dim reply As Response = NetLoadPage("netload.in", "<p>Login fehlgeschlagen.</p>")
            If IsAccount(request.Form("txtuser"), request.Form("txtpass")) Then
                reply = NetLoadPage("netload.in - Premium", "<!-- template: control.tpl --><p>Willkommen, " & Settings.User & "</p>").WithCookie("cookie_user", Issue("premium:" & Settings.User))
            End If
            reply.ContentType = "text/html"
            Return reply
        End If
        If request.Path = "index.php" AndAlso request.Query("id") = "10" Then
            Dim hosted As IO.FileInfo = Me.Hosted(If(request.Form("file_id"), request.Query("file_id")))
            If hosted Is Nothing Then Return NotFoundPage()
            If request.Method = "GET" Then
                Return NetLoadPage("netload.in - " & hosted.Name, "<img src=""/share/images/dlownload_load_goto.gif"" />" & vbLf &
                    "<form method=""post"" action=""index.php?id=10""><img src=""share/includes/captcha.php?t=" & Date.Now.Ticks & """ />" &
                    "<input name=""file_id"" type=""hidden"" value=""" & hosted.Name & """ /><input name=""captcha_check"" type=""text"" /></form>")
            End If
            If Not CaptchaSolved(request.Form("captcha_check")) Then
                Return NetLoadPage("netload.in", "<p>You may forgot the security code or it might be wrong.</p>")
            End If
            Return NetLoadPage("netload.in - " & hosted.Name, "<script type=""text/javascript"">countdown(" & Countdown * 100 & ",'change()');</script>" & vbLf &
                "<a class=""Orange_Link"" href=""http://netload.in/get/" & Issue(hosted.Name) & "/" & hosted.Name & """>Click here for the download</a>")
        End If
        If Not (request.Path.StartsWith("datei") AndAlso request.Path.EndsWith(".htm")) Then Return NotFound()

        Dim file As IO.FileInfo = Hosted(request.Path.Substring(5, request.Path.Length - 9))
        If file Is Nothing Then Return NotFoundPage()
        If Redeem(request.Cookies("cookie_user")) = "premium:" & Settings.User Then Return Response.File(file)
        Return NetLoadPage("netload.in - " & file.Name, "<div class=""dl_first_filename"">" & vbLf & "    " & file.Name &
            "<span style=""color: #8d8d8d;"">, " & Size(file) & "</span></div>" & vbLf &
            "<div class=""Free_dl""><a href=""index.php?id=10&amp;file_id=" & file.Name & """>Free download</a></div>")
    End Function

    Private Shared Function NotFoundPage() As Response
        Return NetLoadPage("netload.in", "<p>Sorry, we don't host the requested file.</p>")
    End Function
End Class
