' Stand-in for qshare.com: http://qshare.com/get/ID/NAME.html
' The file's page sends the browser on to a page whose script writes the download link.
Public Class QShare
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Dim parts As String() = request.Path.Split("/"c)
        If parts(0) = "file" Then Return Release(request.Path.Substring(5))
        If parts(0) = "free" AndAlso parts.Length = 3 AndAlso Redeem(parts(1)) = parts(2) Then
            Return Page("qshare.com - " & parts(2), "<script type=""text/javascript"">writeToPage('<A HREF=""http://s1.qshare.com/file/" & Issue(parts(2)) & "/" & parts(2) & """>Download</A>');</script>")
        End If
        If parts(0) <> "get" OrElse parts.Length < 2 Then Return NotFound()
        Dim file As IO.FileInfo = Hosted(parts(1))
        If file Is Nothing Then Return Page("qshare.com", "<p>Die angeforderte Datei existiert nicht.</p>")
        Return Page("qshare.com - " & file.Name, "<p>" & file.Name & " (" & Size(file) & ")</p>" & vbLf &
            "<script type=""text/javascript"">function free() { window.location = ""http://qshare.com/free/" & Issue(file.Name) & "/" & file.Name & """; }</script>")
    End Function
End Class
