' Stand-in for stealth.to: http://stealth.to/?id=ID
' A folder asks for a click on the mark of a crosshair image, then for a text captcha; then it lists
' its links, each answered by go=download as "LINK|...".
Imports System.Drawing

Public Class Stealth
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path = "libs/crosshair.php" Then Return Crosshair()
        If request.Path = "libs/captcha.php" Then Return CaptchaImage()
        Select Case request.Query("go")
            Case "download"
                Dim link As String = Redeem(request.Query("id"))
                If link Is Nothing Then Return Response.Page("")
                Return New Response With {.ContentType = "text/plain", .Body = System.Text.Encoding.UTF8.GetBytes(link & "|stealth.to")}
            Case "captcha"
                If request.Form("code") IsNot Nothing Then
                    Dim passed As LinkFolder = Folder(Redeem(request.Query("id")))
                    If passed Is Nothing Then Return Page("Stealth.to", "<p>Ordner nicht gefunden</p>")
                    If Not CaptchaSolved(request.Form("code")) Then Return TextCaptcha(request.Query("id"))
                    Return Page("Stealth.to - " & passed.Name, String.Join(vbLf, passed.Links.Select(Function(link, i) "<tr onmouseover=""this.className='on'"" onmouseout=null; $('link" & i & "').hide()><td><a href=""javascript:download('" & Issue(link) & "')"">Link " & (i + 1) & "</a></td></tr>")))
                End If
                Dim clicked As LinkFolder = Folder(request.Query("id"))
                If clicked Is Nothing Then Return Page("Stealth.to", "<p>Ordner nicht gefunden</p>")
                Dim x, y As Integer
                If Integer.TryParse(request.Form("button.x"), x) AndAlso Integer.TryParse(request.Form("button.y"), y) AndAlso
                   Math.Abs(x - Settings.Crosshair.X) <= 8 AndAlso Math.Abs(y - Settings.Crosshair.Y) <= 8 Then
                    Return TextCaptcha(Issue(clicked.Name))
                End If
        End Select
        Dim found As LinkFolder = Folder(request.Query("id"))
        If found Is Nothing Then Return Page("Stealth.to", "<p>Ordner nicht gefunden</p>")
        Return Page("Stealth.to - " & found.Name, "<p>Klicken Sie auf das Kreuz.</p>" & vbLf &
            "<form method=""post"" action=""http://stealth.to/?go=captcha&id=" & found.Name & """><input type=""image"" src=""libs/crosshair.php"" name=""button"" /></form>")
    End Function

    ''' <summary>The text captcha, for a folder whose crosshair was passed (the id is a token for it).</summary>
    Private Function TextCaptcha(ByVal token As String) As Response
        Return Page("Stealth.to", "<form method=""post"" action=""http://stealth.to/?go=captcha&id=" & token & """><img src=""libs/captcha.php"" />" &
            "<input type=""text"" name=""code"" /></form>")
    End Function

    ''' <summary>A picture with a cross at the settings' point.</summary>
    Private Function Crosshair() As Response
        Dim mark As Point = Settings.Crosshair
        Return Png(200, 100,
            Sub(g As Graphics)
                Using pen As New Pen(Color.Red, 2)
                    g.DrawLine(pen, mark.X - 6, mark.Y, mark.X + 6, mark.Y)
                    g.DrawLine(pen, mark.X, mark.Y - 6, mark.X, mark.Y + 6)
                    g.DrawEllipse(pen, mark.X - 4, mark.Y - 4, 8, 8)
                End Using
            End Sub)
    End Function
End Class
