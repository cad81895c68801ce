' Stand-in for depositfiles.com: http://depositfiles.com/files/ID (also /en/files/ID).
' The file's page offers a regular download (POST gateway_result=1), whose page holds the download address.
' Its pages in other languages than English garble umlauts: they declare UTF-8 but send Latin-1.
Public Class DepositFiles
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Dim path As String = Uri.UnescapeDataString(If(request.Path.StartsWith("en/"), request.Path.Substring(3), request.Path))
        If path.StartsWith("files/") Then
            Dim file As IO.FileInfo = Hosted(path.Substring(6).TrimEnd("/"c))
            If file Is Nothing Then Return Page("DepositFiles", "<p>Such file does not exist or it has been removed for infringement of copyrights.</p>")
            Dim body As String = "<div class=""file_name"">File name: <b title=""" & file.Name & """>" & file.Name & "</b></div><p>File size: " & Size(file) & "</p>" & vbLf
            If request.Form("gateway_result") = "1" Then
                body &= "<div id=""download_url"" style=""display:none;"">" & vbLf &
                    "<form action=""http://fileshare1.depositfiles.com/auth-" & Issue(file.Name) & "/" & file.Name & """ method=""get"">" &
                    "<input type=""submit"" value=""Download the file"" /></form></div>"
            Else
                body &= "<form action=""/en/files/" & file.Name & """ method=""post""><input type=""hidden"" name=""gateway_result"" value=""1"" />" &
                    "<input type=""submit"" value=""Regular download"" /></form>"
            End If
            Dim reply As Response = Page("DepositFiles - " & file.Name, body)
            If Not request.Path.StartsWith("en/") Then reply.Body = Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(Text.Encoding.UTF8.GetString(reply.Body))
            Return reply
        End If
        If path.StartsWith("auth-") Then Return Release(path.Substring(5))
        Return NotFound()
    End Function
End Class
