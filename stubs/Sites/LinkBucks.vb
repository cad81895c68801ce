' Stand-in for linkbucks.com: http://linkbucks.com/link/ID/
' An ad page that leads on to the folder's first link; an unknown link leads to LinkNotFound.
Public Class LinkBucks
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If Not request.Path.StartsWith("link/") Then Return NotFound()
        Dim found As LinkFolder = Folder(request.Path.Substring(5).TrimEnd("/"c))
        Dim target As String = If(found Is Nothing OrElse found.Links.Count = 0, "http://www.linkbucks.com/LinkNotFound.aspx", found.Links(0))
        Return Page("Linkbucks", "<p>Site will load in " & Countdown & " seconds</p><a href=""" & target & """ id=""skiplink"">Skip this ad</a>")
    End Function
End Class
