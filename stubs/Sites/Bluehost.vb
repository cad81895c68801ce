' Stand-in for bluehost.to: http://bluehost.to/file/ID
' The free mirror is chosen at goback.php, which sets a cookie; only with it does the file's page
' show the countdown and the download form.
Imports System.Collections.Concurrent

Public Class Bluehost
    Inherits Site

    ''' <summary>The time each session chose the free mirror and was shown the countdown.</summary>
    Private ReadOnly countdownShown As New ConcurrentDictionary(Of String, Date)

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path = "index.php" OrElse request.Path = "" Then
            Return Page("Bluehost.to - Filehosting", "<p>Willkommen bei Bluehost.to</p>")
        End If
        If request.Path = "goback.php" Then
            Dim session As String = request.Form("UPLOADSCRIPT_LOGSESSION")
            If Redeem(session) Is Nothing OrElse request.Form("mirror") <> "free" Then Return Response.Redirect("http://bluehost.to/index.php")
            Return Page("Bluehost.to", "<p>Free-Mirror gewählt.</p>").WithCookie("bluehost_mirror", session)
        End If
        If Not request.Path.StartsWith("file/") Then Return NotFound()

        Dim file As IO.FileInfo = Hosted(request.Path.Substring(5))
        If file Is Nothing Then Return Response.Redirect("http://bluehost.to/index.php")
        Dim mirror As String = request.Cookies("bluehost_mirror")
        Dim chosen As Boolean = Redeem(mirror) = file.Name
        Dim name As String = "<div style=""font-family: Verdana, sans-serif;""><center>" & file.Name & "</center></div>" & vbLf

        If chosen AndAlso request.Form("BluehostVers2dl") IsNot Nothing Then
            Dim shown As Date
            If request.Form("BluehostVers2dl") = file.Name AndAlso request.Form("PHPSESSID") = mirror AndAlso
               request.Form("DownloadV2Hash") = Sign(file.Name & mirror) AndAlso request.Form("access") = "free" AndAlso
               countdownShown.TryGetValue(mirror, shown) AndAlso Date.Now >= shown.AddSeconds(Countdown) Then
                Return Response.File(file)
            End If
            Return Page("Bluehost.to", "<p>Der Download ist nicht möglich.</p>")
        End If
        If chosen Then
            countdownShown(mirror) = Date.Now
            Return Page("Bluehost.to - " & file.Name, name &
                "<script type=""text/javascript"">var start=" & Countdown & ";</script>" & vbLf &
                "<form method=""post"" action=""/file/" & file.Name & """>" & vbLf &
                "<input type=""hidden"" name=""BluehostVers2dl"" value=""" & file.Name & """ />" & vbLf &
                "<input type=""hidden"" name=""DownloadV2Hash"" value=""" & Sign(file.Name & mirror) & """ />" & vbLf &
                "<input type=""hidden"" name=""PHPSESSID"" value=""" & mirror & """ />" & vbLf &
                "<input type=""hidden"" name=""access"" value=""free"" />" & vbLf &
                "<input type=""submit"" value=""Download"" /></form>")
        End If
        Return Page("Bluehost.to - " & file.Name, name & Size(file) & vbLf &
            "<form method=""post"" action=""/goback.php""><input type=""hidden"" name=""UPLOADSCRIPT_LOGSESSION"" value=""" & Issue(file.Name) & """ />" &
            "<button name=""mirror"" value=""free"">Free-Mirror</button></form>")
    End Function
End Class
