' Stand-in for uploaded.to: http://uploaded.to/file/ID
' The free download's form points at a download server, reached after the page's countdown.
' The premium login is https: it answers an auth cookie, which login?coo=1 tells good or not; with
' a good one, the file's link answers the file itself.
Public Class Uploaded
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("dl/") Then Return Release(request.Path.Substring(3))
        Dim premium As Boolean = Redeem(request.Cookies("auth")) = "premium:" & Settings.User
        If request.Path = "login" AndAlso request.Method = "POST" Then
            Dim token As String = If(IsAccount(request.Form("email"), request.Form("password")), Issue("premium:" & Settings.User), Guid.NewGuid().ToString("N"))
            Return Response.Redirect("http://uploaded.to/home").WithCookie("auth", token)
        End If
        If request.Path = "login" Then Return Page("uploaded.to", If(premium, "<p>Login successful</p>", "<p>Login failed!</p>"))
        If Not request.Path.StartsWith("file/") Then Return NotFound()
        Dim file As IO.FileInfo = Hosted(request.Path.Substring(5).TrimEnd("/"c))
        If file Is Nothing Then Return Page("uploaded.to", "<p>File doesn't exist</p>")
        If premium Then Return Response.File(file)
        Return Page(file.Name & " ... at uploaded.to", "<p>" & file.Name & " (" & Size(file) & ")</p>" & vbLf &
            "<form name=""download_form"" method=""post"" action=""http://s30.uploaded.to/dl/" & Issue(file.Name) & "/" & file.Name & """>" &
            "<input type=""submit"" value=""Free Download"" /></form>" & vbLf &
            "<script type=""text/javascript"">var secs = " & Countdown & ";</script>")
    End Function
End Class
