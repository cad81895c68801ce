' Stand-in for zshare.net: http://www.zshare.net/download/ID/
' The POST of the file's form (download=1) answers a script that spells the download link out,
' one character a piece.
Public Class ZShare
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("get/") Then Return Release(request.Path.Substring(4))
        If Not request.Path.StartsWith("download/") Then Return NotFound()
        Dim file As IO.FileInfo = Hosted(request.Path.Substring(9).TrimEnd("/"c))
        If file Is Nothing Then Return Page("zSHARE", "<h2>File Not Found</h2>")
        If request.Form("download") = "1" Then
            Dim link As String = "http://dl.zshare.net/get/" & Issue(file.Name) & "/" & file.Name
            Return Page("zSHARE - " & file.Name, "<script type=""text/javascript"">var link_enc=new Array('" &
                String.Join("','", link.Select(Function(c) c.ToString())) & "');</script>")
        End If
        Return Page("zSHARE - " & file.Name, "<h2>Listening to " & file.Name & "</h2><p>" & Size(file) & "</p>" & vbLf &
            "<form method=""post"" action=""/download/" & file.Name & "/""><input type=""hidden"" name=""download"" value=""1"" /></form>" & vbLf &
            "<a href=""/download/" & file.Name & "/"" style=""font-weight:bold"">Download Now</a>")
    End Function
End Class
