' Stand-in for fast-load.net: http://www.fast-load.net/index.php?pid=ID
Public Class FastLoad
    Inherits Site

    Private Const Missing As String = "<p>Diese Datei existiert nicht / Beschwerde eingegangen</p>"

    Public Overrides Function Answer(ByVal request As Request) As Response
        Select Case request.Path
            Case "index.php"
                Dim file As IO.FileInfo = Hosted(request.Query("pid"))
                If file Is Nothing Then Return Page("fast-load.net", Missing)
                Return Page("fast-load.net - " & file.Name,
                    "<table><tr><td style=""font-size:8pt;"">" & file.Name & "</td></tr>" & vbLf &
                    "<tr><td>Fileserver 1</td><td style=""font-size:8pt;"">" & Size(file) & "</td></tr></table>" & vbLf &
                    "<form action=""download.php"" method=""post""><img src=""includes/captcha123.php"" />" & vbLf &
                    "<input type=""hidden"" name=""fid"" value=""" & file.Name & """ /><input type=""text"" name=""captcha"" />" &
                    "<input type=""submit"" name=""action"" value=""start download"" /></form>")
            Case "includes/captcha123.php"
                Return CaptchaImage()
            Case "download.php"
                Dim file As IO.FileInfo = Hosted(request.Form("fid"))
                If file Is Nothing Then Return Page("fast-load.net", Missing)
                If Not CaptchaSolved(request.Form("captcha")) Then Return Page("fast-load.net", "<p>You entered a wrong captcha code.</p>")
                Return Response.File(file)
        End Select
        Return NotFound()
    End Function
End Class
