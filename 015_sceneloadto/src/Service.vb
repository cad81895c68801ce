' Scrapes a sceneload.to download page and collects the link targets it reveals. parse reads the
' password, the captcha image and the hidden form fields, then posts the captcha code back,
' repeating until the wrong-code message is gone. It then adds every remaining form action to Id.
' ermittle_thread hands back its argument unchanged, and ParsePackageName always uses the fixed
' site name.
Imports System.ComponentModel, System.Threading, System.Text.RegularExpressions
Imports Plugin
Imports captcha

Public Class Service
    Inherits Plugin.Service


    ''' <summary>
    ''' Resolving needs no request, because each link is already final once parse has added it to
    ''' Id.
    ''' </summary>
    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As DoWorkEventArgs)
        Dim link As String = CStr(e.Argument)

        e.Result = link
    End Sub

    Public Overrides Sub parse()
        Dim captchaimage As String = "", cap As captcha.Captcha = Nothing
        Dim z As Integer = 0
        Dim result As Http.Result
        Dim url2 As String = ""
        Dim post As String = ""
        Dim tt, cc, mm, ii As String

        ' Each pass reloads the page so the hidden fields and security code are fresh. The loop
        ' ends when the reply lacks the wrong-code message; without a code, parse ends.
        Do
            result = Http.SendMore(Url, "", Http.HTTPMethod.GET, "", Url, False, True, Http.cookie, True)
            ' Each cut moves the HTML forward past one marker, so every later search only sees
            ' text after it and the markers must appear in this order.
            result.Html = result.Html.Substring(result.Html.IndexOf("Passwort:"))
            result.Html = result.Html.Substring(result.Html.IndexOf(";"">") + 3)
            ' The password runs from the first `;">` after "Passwort:" up to the next closing tag.
            Dim pw As String = result.Html.Substring(0, result.Html.IndexOf("</"))

            ' These three values mean no password, so Options is only replaced when a real one
            ' appears.
            If Not pw = "n/a" And Not pw = "-" And Not pw = "-kein Passwort-" Then
                Options = New DownloadOption()
                Options.Passwort = pw
            End If
            result.Html = result.Html.Substring(result.Html.IndexOf("Downloaden ohne Wartezeit?"))
            result.Html = result.Html.Substring(result.Html.IndexOf("ACTION=""") + 8)
            ' The form action is relative and ends at `" E`, so the host is prefixed to make url2
            ' absolute.
            url2 = "http://www.sceneload.to" + result.Html.Substring(0, result.Html.IndexOf(""" E"))

            result.Html = result.Html.Substring(result.Html.IndexOf("/gfx/secure/"))
            captchaimage = "http://www.sceneload.to" + result.Html.Substring(0, result.Html.IndexOf(""" ALT"))

            ' The offset of 16 skips the 8-character marker plus 8 more characters, so each value
            ' must start exactly there and end at `">`.
            result.Html = result.Html.Substring(result.Html.IndexOf("NAME=""m""") + 16)
            mm = result.Html.Substring(0, result.Html.IndexOf(""">"))

            result.Html = result.Html.Substring(result.Html.IndexOf("NAME=""c""") + 16)
            cc = result.Html.Substring(0, result.Html.IndexOf(""">"))

            result.Html = result.Html.Substring(result.Html.IndexOf("NAME=""t""") + 16)
            tt = result.Html.Substring(0, result.Html.IndexOf(""">"))

            result.Html = result.Html.Substring(result.Html.IndexOf("NAME=""i""") + 16)
            ii = result.Html.Substring(0, result.Html.IndexOf(""">"))

            cap = New captcha.Captcha(captchaimage, Info, Http.cookie)

            ' Querying, NotSupported and Cancel end parse with no links added, and any other
            ' status goes on to post cap.Code.
            Select Case cap.CheckCaptcha(0)
                Case captcha.Captcha.Status.Querying
                    Exit Sub
                Case captcha.Captcha.Status.NotSupported
                    Exit Sub
                Case captcha.Captcha.Status.Cancel
                    Exit Sub
            End Select

            post = String.Format("t={0}&c={1}&m={2}&i={3}&code={4}", tt, cc, mm, ii, cap.Code)

            result = Http.SendMore(url2, post, Http.HTTPMethod.POST, "", Url, False, True, Http.cookie, True)

            If Not result.Html.Contains("Der Sichheitscode wurde falsch eingeben") Then
                Exit Do
            End If
        Loop While True

        Do
            ' Each remaining `ACTION="` marks one link form, and the loop ends when none is left.
            z = result.Html.IndexOf("ACTION=""")

            If z = -1 Then Exit Do


            result.Html = result.Html.Substring(result.Html.IndexOf("ACTION=""") + 8)
            ' The link starts after the 8-character `ACTION="` and ends at `" M`.
            Dim link As String = result.Html.Substring(0, result.Html.IndexOf(""" M"))


            Id.Add(link)
        Loop
    End Sub

    Public Overrides Function ParsePackageName(ByVal url As String) As String
        ' The url argument is ignored.
        Return MyBase.ParsePackageName("Sceneload.to")
    End Function
End Class
