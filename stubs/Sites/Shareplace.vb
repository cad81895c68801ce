' Stand-in for shareplace.com: http://www.shareplace.com/?ID/NAME.html
' The file's page sends the browser on to the download address with a script.
Public Class Shareplace
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("download/") Then Return Release(request.Path.Substring(9))
        Dim query As String = Uri.UnescapeDataString(request.Url.Query.TrimStart("?"c))
        Dim file As IO.FileInfo = Hosted(query.Split("/"c)(0))
        If file Is Nothing Then Return Page("SharePlace", "<p>Your requested file is not found</p>")
        Return Page("SharePlace - " & file.Name, "<p>" & file.Name & " (" & Size(file) & ")</p>" & vbLf &
            "<script type=""text/javascript"">setTimeout(function () { document.location=""http://www.shareplace.com/download/" & Issue(file.Name) & "/" & file.Name & """; }, " & Countdown * 1000 & ");</script>")
    End Function
End Class
