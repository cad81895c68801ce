' Stand-in for sceneload.to: http://www.sceneload.to/download/ID/
' A folder shows its password and a captcha form with signed hidden fields; the right code lists
' a form for each link, whose action is the link.
Public Class SceneLoad
    Inherits Site

    Public Overrides Function Answer(ByVal request As Request) As Response
        If request.Path.StartsWith("gfx/secure/") Then Return If(Redeem(request.Path.Substring(11).Replace(".png", "")) Is Nothing, NotFound(), CaptchaImage())
        Dim parts As String() = request.Path.TrimEnd("/"c).Split("/"c)
        If parts(0) <> "download" OrElse parts.Length < 2 Then Return NotFound()
        Dim found As LinkFolder = Folder(parts(1))
        If found Is Nothing Then Return Page("Sceneload.to", "<p>Der Download wurde nicht gefunden.</p>")

        If parts.Length = 3 AndAlso parts(2) = "free" Then
            If Redeem(request.Form("c")) = found.Name AndAlso request.Form("m") = found.Name AndAlso
               request.Form("i") = Sign(request.Form("c") & request.Form("t")) AndAlso CaptchaSolved(request.Form("code")) Then
                Return Page("Sceneload.to - " & found.Name, String.Join(vbLf, found.Links.Select(Function(link, i) "<FORM ACTION=""" & link & """ METHOD=""GET"" TARGET=""_blank""><INPUT TYPE=""submit"" VALUE=""Mirror " & (i + 1) & """></FORM>")))
            End If
            Return Page("Sceneload.to", "<p>Der Sichheitscode wurde falsch eingeben.</p>")
        End If
        Dim token As String = Issue(found.Name), time As String = Date.Now.Ticks.ToString()
        Return Page("Sceneload.to - " & found.Name, "<table><tr><td>Passwort:</td><td style=""color:red;"">" & If(found.Password = "", "-kein Passwort-", found.Password) & "</td></tr></table>" & vbLf &
            "<p>Downloaden ohne Wartezeit?</p>" & vbLf &
            "<FORM ACTION=""/download/" & found.Name & "/free/"" ENCTYPE=""application/x-www-form-urlencoded"" METHOD=""POST"">" &
            "<IMG SRC=""/gfx/secure/" & token & ".png"" ALT=""Code"">" &
            "<INPUT TYPE=""hidden"" NAME=""m"" VALUE=""" & found.Name & """><INPUT TYPE=""hidden"" NAME=""c"" VALUE=""" & token & """>" &
            "<INPUT TYPE=""hidden"" NAME=""t"" VALUE=""" & time & """><INPUT TYPE=""hidden"" NAME=""i"" VALUE=""" & Sign(token & time) & """>" &
            "<INPUT TYPE=""text"" NAME=""code""></FORM>")
    End Function
End Class
