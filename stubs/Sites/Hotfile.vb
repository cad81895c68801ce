' Stand-in for hotfile.com: http://hotfile.com/dl/ID/
' The file's page holds a form with the time it was shown and its wait, signed by the site; once
' the wait is over, its POST gives the download link.
Public Class Hotfile
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("get/") Then Return Release(request.Path.Substring(4))
        If Not request.Path.StartsWith("dl/") Then Return NotFound()

        Dim file As IO.FileInfo = Hosted(request.Path.Substring(3).TrimEnd("/"c))
        If file Is Nothing Then Return Page("HotFile", "<p>This file is either removed due to copyright claim or is deleted by the uploader.</p>")
        Dim now As Long = CLng(Math.Floor((Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds))
        If request.Form("action") = "capt" Then
            Dim tm As String = request.Form("tm"), wait As String = request.Form("wait")
            If request.Form("tmhash") = Sign(file.Name & tm) AndAlso request.Form("waithash") = Sign(wait & tm) AndAlso
               now >= CLng(tm) + CLng(wait) Then
                Return Page("HotFile - " & file.Name, "<p><a href=""http://hotfile.com/get/" & Issue(file.Name) & "/" & file.Name & """>Click here to download</a></p>")
            End If
        End If
        Return Page("HotFile - " & file.Name, "<h2>Downloading " & file.Name & " (" & Size(file) & ")</h2>" & vbLf &
            "<form style=""margin:0;"" action=""/dl/" & file.Name & "/"" method=post name=f>" &
            "<input type=hidden name=action value=capt><input type=hidden name=tm value=" & now & ">" &
            "<input type=hidden name=tmhash value=" & Sign(file.Name & now) & "><input type=hidden name=wait value=" & Countdown & ">" &
            "<input type=hidden name=waithash value=" & Sign(Countdown & now) & "></form>")
    End Function
End Class
