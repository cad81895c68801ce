' Stand-in for 3dl.am: http://3dl.am/download/ID/
' The folder's page shows its name, password and a captcha; the right answer lists one page of the
' site's own for each link, whose first src is the link.
Public Class DreiDl
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Dim parts As String() = request.Path.TrimEnd("/"c).Split("/"c)
        If request.Path = "images/captcha5.php" Then Return CaptchaImage()
        If parts(0) = "link" AndAlso parts.Length = 2 AndAlso Redeem(parts(1)) IsNot Nothing Then
            Return Page("3dl.am", "<iframe src=""" & Redeem(parts(1)) & """ width=""100%"" height=""100%""></iframe>")
        End If
        If parts(0) <> "download" OrElse parts.Length < 2 Then Return NotFound()

        Dim found As LinkFolder = Folder(parts(parts.Length - 1))
        If found Is Nothing Then Return Page("3dl.am", "<p>Dieser Download existiert nicht.</p>")
        If parts.Length = 3 AndAlso parts(1) = "start" Then
            If Not CaptchaSolved(request.Form("antwort")) Then Return Page("3dl.am", "<p>Die Antwort war falsch.</p>")
            Return Page("3dl.am - " & found.Name, String.Join(vbLf, found.Links.Select(
                Function(link) "<input type='text' size='60' value='http://3dl.am/link/" & Issue(link) & "/' readonly='readonly' />")))
        End If
        Return Page("3dl.am - " & found.Name,
            "<a href=""#"" onmouseover=""Tip('" & found.Name & "')"">" & found.Name & "</a>" & vbLf &
            If(found.Password = "", "", "<p>Passwort: <input type='text' value='" & found.Password & "' readonly='readonly' /></p>" & vbLf) &
            "<form method=""post"" action=""/download/start/" & found.Name & "/""><img src=""http://3dl.am/images/captcha5.php?file_id=" & found.Name & "&key=" & Sign(found.Name) & """ />" &
            "<input type=""text"" name=""antwort"" /></form>")
    End Function
End Class
