' Stand-in for filefactory.com: http://www.filefactory.com/file/ID/
' The file's page links to a /dlf/ page, which holds the download link and the wait before it.
Public Class FileFactory
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Dim parts As String() = request.Path.TrimEnd("/"c).Split("/"c)
        If parts(0) = "file" AndAlso parts.Length = 2 Then
            Dim file As IO.FileInfo = Hosted(parts(1))
            If file Is Nothing Then Return Page("FileFactory", "<h1>File Not Found</h1><p>Sorry, this file is no longer available.</p>")
            Return Page("FileFactory - " & file.Name, "<h1>" & file.Name & "</h1><p>" & Size(file) & "</p>" & vbLf &
                "<a href=""/dlf/f/" & Issue(file.Name) & "/" & file.Name & "/"" id=""basicLink"">Download with FileFactory Basic</a>")
        End If
        If parts(0) = "dlf" AndAlso parts.Length = 4 AndAlso Redeem(parts(2)) = parts(3) Then
            Return Page("FileFactory - " & parts(3), "<p><a href=""http://dl001.filefactory.com/dl/" & parts(2) & "/" & parts(3) & """>Click here to begin your download</a></p>" & vbLf &
                "<input type=""hidden"" id=""startWait"" value=""" & Countdown & """ />")
        End If
        If parts(0) = "dl" Then Return Release(request.Path.Substring(3), "application/force-download")
        Return NotFound()
    End Function
End Class
