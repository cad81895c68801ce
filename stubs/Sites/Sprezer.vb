' Stand-in for sprezer.com: http://www.sprezer.com/file/ID
' Each link of a folder has a page of its own that frames the link, written in hex entities.
Public Class Sprezer
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path = "get.php" Then
            Dim link As String = Redeem(request.Query("id"))
            If link Is Nothing Then Return NotFound()
            Dim entities As String = String.Concat(link.Select(Function(c) "&#x" & AscW(c).ToString("x2") & ";"))
            Return Page("Sprezer", "<iframe src=""" & entities & """ width=""100%"" height=""100%""></iframe>")
        End If
        If Not request.Path.StartsWith("file/") Then Return NotFound()
        Dim found As LinkFolder = Folder(request.Path.Substring(5).TrimEnd("/"c))
        If found Is Nothing Then Return Page("Sprezer", "<p>Datei gelöscht oder falscher Link</p>")
        Return Page("Sprezer - " & found.Name, String.Join(vbLf, found.Links.Select(Function(link, i) "<a href=""get.php?id=" & Issue(link) & """>Link " & (i + 1) & "</a><br />")))
    End Function
End Class
