' Stand-in for ddl-warez.org: http://www.ddl-warez.org/detail.php?id=ID
' A folder shows only to a client holding the cookie of index2.php; it asks a question (the
' captcha code written backwards), and then lists a form for each link, whose POST to
' get_file.php answers a frameset whose third frame is the link.
Public Class DdlWarez
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Select Case request.Path
            Case "index2.php"
                Return Page("DDL-Warez", "<p>Willkommen</p>").WithCookie("ddlsession", Issue("index2"))
            Case "get_file.php"
                Dim link As String = Redeem(request.Form("token"))
                If link Is Nothing OrElse request.Form("hash") <> Sign(request.Form("token")) Then Return NotFound()
                Return Response.Page("<html><frameset rows=""80,*,0""><FRAME SRC=""http://www.ddl-warez.org/top.php"" NAME=""top"">" &
                    "<FRAME SRC=""" & link & """ NAME=""main""><FRAME SRC=""" & link & """ NAME=""hidden""></frameset></html>")
            Case "detail.php"
                Dim found As LinkFolder = Folder(request.Query("id"))
                If found Is Nothing Then Return Page("DDL-Warez", "<p>Kein Eintrag gefunden.</p>")
                Dim title As String = "<table><tr><td valign=""middle"">" & found.Name & " <small>(" & found.Links.Count & " Links)</small></td></tr></table>" & vbLf
                If Redeem(request.Cookies("ddlsession")) <> "index2" Then Return Page("DDL-Warez - " & found.Name, title & "<p>Bitte rufen Sie zuerst die Startseite auf.</p>")
                If request.Form("simple") = StrReverse(Settings.CaptchaCode) Then
                    Return Page("DDL-Warez - " & found.Name, title & String.Join(vbLf, found.Links.Select(Function(link, i) DownloadForm(found, link, i + 1))))
                End If
                Return Page("DDL-Warez - " & found.Name, title & "<form method=""post"" action=""""><b>Spamschutz</b><br />Schreiben Sie " &
                    Settings.CaptchaCode & " rückwärts:<br /><input type=""text"" name=""simple""><input type=""submit"" value=""OK"" /></form>")
        End Select
        Return NotFound()
    End Function

    Private Function DownloadForm(ByVal found As LinkFolder, ByVal link As String, ByVal number As Integer) As String
        Dim token As String = Issue(link)
        Return "<form name=""dlid" & number & """ method=""post"" action=""get_file.php"" target=""_blank"">" &
            "<input type=""hidden"" name=""folder"" value=""" & found.Name & """ /><input type=""hidden"" name=""link"" value=""" & number & """ />" &
            "<input type=""hidden"" name=""token"" value=""" & token & """ /><input type=""hidden"" name=""hash"" value=""" & Sign(token) & """ />" &
            "<input type=""submit"" value=""Download " & number & """ /></form>"
    End Function
End Class

''' <summary>Stand-in for cryptload.info, whose cl-back.jpg is the blank picture behind ddl-warez.org's question.</summary>
Public Class CryptLoad
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        Return If(request.Path = "cl-back.jpg", Picture(""), NotFound())
    End Function
End Class
