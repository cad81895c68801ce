' Stand-in for yourfiles.biz: http://yourfiles.biz/?d=ID
' The file's page sends the browser on to the download address with a script.
Public Class YourFiles
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path = "download.php" Then
            Dim hosted As IO.FileInfo = Me.Hosted(request.Query("name"))
            If hosted IsNot Nothing AndAlso Redeem(request.Query("id")) = hosted.Name Then Return Response.File(hosted)
            Return NotFound()
        End If
        Dim file As IO.FileInfo = Hosted(request.Query("d"))
        If file Is Nothing Then
            Return Page("YourFiles", "<meta http-equiv=""refresh"" content=""3; url=http://yourfiles.biz/"" /><p>Please wait while we transfer you...</p>")
        End If
        Dim link As String = "http://yourfiles.biz/download.php?id=" & Issue(file.Name) & "&name=" & file.Name
        Return Page("YourFiles - " & file.Name, "<p><a href=""" & link & """>" & file.Name & "</a> (" & Size(file) & ")</p>" & vbLf &
            "<script type=""text/javascript"">document.location=""" & link & """;</script>")
    End Function
End Class
