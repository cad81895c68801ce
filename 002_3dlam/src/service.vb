' Resolves links from one site's download pages for the plugin host. parse fetches the page at
' Url, cuts a file id and key out of its HTML, loads a captcha for them and posts its answer. It
' then adds each single-quoted value found in the reply to Id. ParsePackageName reads a package
' name and an optional password from a page, then passes the name to the base method.
' ermittle_thread runs as a BackgroundWorker handler and leaves the first src attribute value of a
' page in e.Result.
Imports System.Collections.Specialized
Imports System.Net
Imports Plugin

Public Class service
    Inherits Plugin.Service

    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim url As String = CStr(e.Argument)
        ' Any failure, such as a page lacking a closing quote, is swallowed, so e.Result stays
        ' unset.
        Try
            Dim result As Plugin.Http.Result = Plugin.Http.SendMore(url)

            url = result.Html.Substring(result.Html.IndexOf("src=""") + 5)
            url = url.Substring(0, url.IndexOf(""""))

            e.Result = url

        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub parse()
        Dim code As String
        Dim x As String
        Dim pfile_id, key As String

        Dim namebuffer As NameValueCollection
        Dim res As Http.Result

        res = Http.SendMore(Url)

        'pfile_id abrufen
        pfile_id = res.Html.Substring(res.Html.IndexOf("file_id=") + 8)
        pfile_id = pfile_id.Substring(0, pfile_id.IndexOf("&"))

        'key abrufen
        key = res.Html.Substring(res.Html.IndexOf("key=") + 4)
        key = key.Substring(0, key.IndexOf(""""))

        'CAPTCHA LADEN
        Dim captcha As New captcha.Captcha("http://3dl.am/images/captcha5.php?file_id=" & pfile_id & "&key=" & key, Info, Plugin.Http.cookie)

        ' A failed captcha ends parse with Id unchanged.
        If captcha.CheckCaptcha = captcha.Status.Fail Then Return

        'NAMEBUFFER
        namebuffer = New NameValueCollection
        namebuffer.Add("antwort", captcha.Code)

        res = Http.SendMore("http://3dl.am/download/start/" & pfile_id & "/", Http.Parameter(namebuffer), Http.HTTPMethod.POST, , Url, , , Http.cookie)

        Try
            x = res.Html
            While x.Contains("value='")
                code = x.Substring(x.IndexOf("value='") + 7)
                code = code.Substring(0, code.IndexOf("'"))
                ' Deleting 20 characters from the marker removes this occurrence of "value='", so
                ' the next pass finds the following one.
                x = x.Remove(x.IndexOf("value='"), 20)
                Me.Id.Add(code)
            End While
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function ParsePackageName(ByVal url As String) As String
        Dim res As Http.Result = Plugin.Http.SendMore(url)
        Dim name, pw As String
        name = res.Html.Substring(res.Html.IndexOf("Tip('") + 5)
        name = name.Substring(0, name.IndexOf("'"))

        ' Options is replaced only when the page has a password field.
        If res.Html.Contains("type='text' value='") Then
            pw = res.Html.Substring(res.Html.IndexOf("type='text' value='") + 19)
            pw = pw.Substring(0, pw.IndexOf("'"))
            Me.Options = New Plugin.DownloadOption
            Me.Options.Passwort = pw
        End If
        Return MyBase.ParsePackageName(name)
    End Function

End Class
