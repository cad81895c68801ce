' Turns a stealth.to page into download ids, then resolves each id into a link. parse fetches Url
' and keeps answering crosshair or text captchas, which captcha.Captcha presents using the shared
' Http cookies. Once no captcha remains, it scrapes the ids into Id. ermittle_thread runs as a
' BackgroundWorker DoWork handler and turns one id into a link.
Imports Plugin
Imports System.ComponentModel
Imports captcha
Imports System.Collections.Specialized
<Serializable()> _
Public Class Service
    Inherits Plugin.Service
    ''' <summary>
    ''' The debug log is opened in append mode whenever an instance is created, and the relative
    ''' path resolves against the working directory.
    ''' </summary>
    Dim logger As New System.IO.FileStream("log/stealth_debuglog.txt", System.IO.FileMode.Append, System.IO.FileAccess.Write, IO.FileShare.ReadWrite)
    Dim writer As New System.IO.StreamWriter(logger)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' e.Argument carries one id, and e.Result receives the link, or Nothing if anything fails.
    ''' </summary>
    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim link As String = CStr(e.Argument)
        Try
            Dim url As String = "http://stealth.to/index.php?go=download&id=" & link
            Dim result As Http.Result = Http.SendMoreTimes(url, "", Plugin.Http.HTTPMethod.GET, , , , True, , True)
            ' The reply is read as "link|rest". If it has no pipe, IndexOf returns -1, Substring
            ' throws, and the result becomes Nothing.
            Dim dl As String = result.Html.Substring(0, result.Html.IndexOf("|"))
            e.Result = dl
        Catch exp As Exception
            e.Result = Nothing
        End Try
    End Sub

    Public Overrides Sub parse()
        Try
            Dim result As Http.Result = Http.SendMoreTimes(Url)
            Dim html As String = result.Html

            ' The loop repeats while either captcha script still appears, so a rejected answer
            ' prompts again. Cancelling either captcha leaves parse before any id is added.
            Do
                Dim parameters As New Specialized.NameValueCollection()

                If html.Contains("libs/crosshair.php") Then
                    Dim Crosshair As New captcha.Captcha("http://stealth.to/libs/crosshair.php", Me.Info, Http.cookie)
                    If Crosshair.CheckCaptcha() = captcha.Captcha.Status.Cancled Then
                        Exit Sub
                    End If
                    ' For example, a code of "x12y34" becomes the form body
                    ' "button.x=12&button.y=34".
                    Dim captcha_string = Crosshair.Code.Replace("x", "button.x=")
                    captcha_string = captcha_string.Replace("y", "&button.y=")
                    ' The captcha id is the text after "go=captcha&id=", which is 14 characters,
                    ' up to the next double quote.
                    Dim id = html.Substring(html.IndexOf("go=captcha&id=") + 14)
                    id = id.Substring(0, id.IndexOf(""""))
                    result = Http.SendMore("http://stealth.to/?go=captcha&id=" & id, captcha_string, Plugin.Http.HTTPMethod.POST, , Url, , True, , True)
                    html = result.Html
                End If

                If html.Contains("libs/captcha.php") Then 'Captcha
                    Dim textCaptcha As New captcha.Captcha("http://stealth.to/libs/captcha.php", Me.Info, Http.cookie)
                    If textCaptcha.CheckCaptcha() = captcha.Captcha.Status.Cancled Then
                        Exit Sub
                    End If
                    parameters.Add("code", textCaptcha.Code)
                    Dim id = html.Substring(html.IndexOf("go=captcha&id=") + 14)
                    id = id.Substring(0, id.IndexOf(""""))
                    result = Http.SendMore("http://stealth.to/?go=captcha&id=" & id, Http.Parameter(parameters), Plugin.Http.HTTPMethod.POST, , Url, , True, , True)
                    html = result.Html
                End If
                If Not html.Contains("libs/captcha.php") And Not html.Contains("libs/crosshair.php") Then Exit Do
            Loop

            Dim Links As String
            Dim counter = 0
            Do
                counter = html.IndexOf("onmouseout=null; $('link")
                If counter = -1 Then Exit Do
                ' Skipping past the marker keeps the next IndexOf from finding the same entry
                ' again.
                html = html.Substring(counter + 5)
                html = html.Substring(html.IndexOf("download('") + 10)
                Links = html.Substring(0, html.IndexOf("'"))
                ' Ids are added in page order, and duplicates are kept.
                Me.Id.Add(Links)
            Loop

        Catch exp As Exception

        End Try
    End Sub
End Class
