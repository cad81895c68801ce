''' <summary>
''' Extracts download links from a matching detail page by way of the shared `Plugin.Http.cookie`
''' jar. `parse` loads a start page to gather cookies and then the page at `Url`. It answers
''' captchas for as long as the page still asks for one, then stores each download form's inner HTML
''' in `Id`. `ermittle_thread` takes one such snippet as `e.Argument` and posts its fields back. It
''' returns the third frame's source URL as `e.Result`. `ParsePackageName` fetches a page without
''' cookies and hands the text after a middle-aligned table cell to the base class.
''' </summary>
Public Class service
    Inherits Plugin.Service

    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim tmp As String = CStr(e.Argument)

        Dim post_data As New Specialized.NameValueCollection

        ' Runs four times. Each pass skips past `name` plus 6 characters and past `value` plus 7
        ' characters, and reads up to the next quote. For example, `name="a" value="b"` adds the
        ' pair a=b. A snippet with fewer than four pairs throws.
        For i As Integer = 2 To 5
            tmp = tmp.Substring(tmp.IndexOf("name") + 6)
            Dim curName As String = tmp.Substring(0, tmp.IndexOf(""""))
            tmp = tmp.Substring(tmp.IndexOf("value") + 7)
            Dim curValue As String = tmp.Substring(0, tmp.IndexOf(""""))
            post_data.Add(curName, curValue)
        Next

        'Post_data herunterladen:
        Dim download As Plugin.Http.Result
        ' Sends the collected fields with `Url` as the referer, using the same cookie jar that
        ' `parse` filled.
        download = Plugin.Http.SendMore("http://www.ddl-warez.org/get_file.php", Plugin.Http.Parameter(post_data), Plugin.Http.HTTPMethod.POST, "", Url, False, True, Plugin.Http.cookie, True)


        ' The first two steps move one character past each earlier `<FRAME SRC="`, so the third
        ' search finds the third frame. The +12 then skips that whole tag.
        tmp = download.Html.Substring(download.Html.IndexOf("<FRAME SRC=" & """") + 1)
        tmp = tmp.Substring(tmp.IndexOf("<FRAME SRC=" & """") + 1)
        tmp = tmp.Substring(tmp.IndexOf("<FRAME SRC=" & """") + 12)
        tmp = tmp.Substring(0, tmp.IndexOf(""""))

        e.Result = tmp

    End Sub

    Public Overrides Sub parse()

        Try
            Dim download As Plugin.Http.Result = Plugin.Http.SendMore("http://www.ddl-warez.org/index2.php", "", Plugin.Http.HTTPMethod.GET, "", "", False, True, Plugin.Http.cookie, True)

            ' Copies the www host's cookies to the bare domain, so requests to either host carry
            ' the same session.
            Plugin.Http.cookie.Add(New Uri("http://www.ddl-warez.org"), New Net.Cookie("layddl", "1"))
            Plugin.Http.cookie.Add(New Uri("http://ddl-warez.org"), Plugin.Http.cookie.GetCookies(New Uri("http://www.ddl-warez.org")))

            download = Plugin.Http.SendMore(Url, "", Plugin.Http.HTTPMethod.GET, "", "http://www.ddl-warez.org/index2.php", False, True, Plugin.Http.cookie, True)

            'Captcha:
            Dim cap As captcha.Captcha
            Dim message As String
            Dim simple As String


            Do
                ' The +30 is the length of `<form method="post" action="">`, so `message` starts
                ' right after that tag.
                message = download.Html.Substring(download.Html.IndexOf("<form method=" & ControlChars.Quote & "post" & ControlChars.Quote & " action=" & ControlChars.Quote & ControlChars.Quote & ">") + 30)
                message = message.Substring(0, message.IndexOf("<input"))


                ' Each pass removes every copy of the first remaining `<...>` tag, until only text
                ' is left.
                Do Until Not message.Contains("<")
                    Dim remove_this As String = message.Substring(message.IndexOf("<"))
                    remove_this = remove_this.Substring(0, remove_this.IndexOf(">") + 1)
                    message = message.Replace(remove_this, "")
                Loop
                ' The first ten characters of the normalized, tag-free text are dropped.
                message = message.Normalize.Substring(10)


                ' The loop repeats while the page still has the `simple` text field. Each answer
                ' is posted, and the reply becomes the page checked next.
                If download.Html.Contains("<input type=" & ControlChars.Quote & "text" & ControlChars.Quote & " name=" & ControlChars.Quote & "simple" & ControlChars.Quote & ">") = True Then
                    cap = New captcha.Captcha("http://cryptload.info/cl-back.jpg", Me.Info, Plugin.Http.cookie)
                    cap.Message = message


                    If cap.CheckCaptcha(0) = captcha.Captcha.Status.Failure Then
                        Exit Sub
                    End If

                    simple = "simple=" & cap.Code

                    download = Plugin.Http.SendMore(Url, simple, Plugin.Http.HTTPMethod.POST, "", Url, False, True, Plugin.Http.cookie, True)

                Else
                    Exit Do
                End If


            Loop


            Dim strTmp As String

            ' `= Not True` makes this loop while the form marker is still present. Cutting `Html`
            ' after each match lets the next pass find the following form.
            Do Until download.Html.Contains("<form name=" & ControlChars.Quote & "dlid") = Not True

                strTmp = download.Html.Substring(download.Html.IndexOf("<form name=" & ControlChars.Quote & "dlid") + 30)
                strTmp = strTmp.Substring(0, strTmp.IndexOf("/form>"))

                Id.Add(strTmp)
                download.Html = download.Html.Substring(download.Html.IndexOf("<form name=" & ControlChars.Quote & "dlid") + 30)

            Loop

        Catch ex As Exception
            ' Any exception ends parsing quietly. Snippets already added to `Id` remain.
            Exit Sub
        End Try

    End Sub

    Public Overrides Function ParsePackageName(ByVal url As String) As String

        Dim download As Plugin.Http.Result = Plugin.Http.SendMore(url, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, Nothing, True)

        Dim strTmp As String
        ' The +20 is the length of `<td valign="middle">`. The name runs up to the first space
        ' followed by `<`.
        strTmp = download.Html.Substring(download.Html.IndexOf("<td valign=" & ControlChars.Quote & "middle" & ControlChars.Quote & ">") + 20)
        strTmp = strTmp.Substring(0, strTmp.IndexOf(" <"))

        Return MyBase.ParsePackageName(strTmp)


    End Function
End Class
