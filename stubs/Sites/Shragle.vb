' Stand-in for shragle.com: http://www.shragle.com/files/ID
Public Class Shragle
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("files/") Then
            Dim file As IO.FileInfo = Hosted(request.Path.Substring(6).TrimEnd("/"c))
            If file Is Nothing Then Return Page("Shragle", "<h2>Datei nicht gefunden</h2><p>Die von Ihnen gewählte Datei wurde nicht gefunden.</p>")
            Return Page("Shragle - " & file.Name,
                "<h2>" & file.Name & "</h2><p>" & Size(file) & "</p>" & vbLf &
                "<form id=""download"" action=""http://dl.shragle.com/download.php"" method=""post"">" & vbLf &
                "<input type=""hidden"" name=""fileID"" value=""" & file.Name & """ />" &
                "<input type=""hidden"" name=""dlSession"" value=""" & Issue(file.Name) & """ />" & vbLf &
                "<input type=""submit"" name=""submit"" value=""Download"" /></form>")
        End If
        If request.Path = "download.php" Then
            Dim file As IO.FileInfo = Hosted(request.Form("fileID"))
            If file Is Nothing OrElse Redeem(request.Form("dlSession")) <> file.Name Then
                Return Page("Shragle", "<p>Ihre Sitzung ist abgelaufen. Bitte laden Sie die Seite neu.</p>")
            End If
            Return Response.File(file)
        End If
        Return NotFound()
    End Function
End Class
