' Stand-in for relink.us: http://relink.us/go.php?id=ID
' A folder holds a form for each link, whose page frames the link.
Public Class Relink
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path <> "go.php" Then Return NotFound()
        If request.Query("lid") IsNot Nothing Then
            Dim link As String = Redeem(request.Query("lid"))
            If link Is Nothing Then Return NotFound()
            Return Page("relink.us", "<div id=""pagetext""><iframe src=""" & link & """></iframe></div>")
        End If
        Dim found As LinkFolder = Folder(request.Query("id"))
        If found Is Nothing Then Return Page("relink.us", "<p>Folder not found.</p>")
        Return Page("relink.us - " & found.Name, String.Join(vbLf, found.Links.Select(Function(link, i) "<form action='go.php?lid=" & Issue(link) & "' method='post' target='_blank'><input type='submit' value='Link " & (i + 1) & "' /></form>")))
    End Function
End Class
