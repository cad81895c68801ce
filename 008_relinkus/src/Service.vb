' Turns a relink.us page into target links: parse fetches Me.Url, then for each go.php form action
' it fetches that page, takes the first src after pagetext, follows one yourlayer.com hop if
' needed, and adds the result to Me.Id.
Imports Plugin.Http

Public Class Service
    Inherits Plugin.Service
    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim c As String = CStr(e.Argument)
        e.Result = c
    End Sub

    Public Overrides Sub parse()

        Dim res As Result
        Dim link As String = Me.Url

        res = Plugin.Http.SendMore(link, "", HTTPMethod.GET, "", Me.Url, False, True, Plugin.Http.cookie, True)
        Me.Url = link

        While res.Html.IndexOf("action='go.php") <> -1
            ' Skipping 8 characters drops action=' so the text starts at go.php; cutting Html here
            ' also moves the loop on to the next form.
            res.Html = res.Html.Substring(res.Html.IndexOf("action='go.php") + 8)

            ' Ends the relative URL at the quote before the next attribute, e.g. go.php?id=7'
            ' method gives go.php?id=7.
            Dim urlfound As String = res.Html.Substring(0, res.Html.IndexOf("' m"))

            link = "http://relink.us/" & urlfound

            Dim res2 As Result = Plugin.Http.SendMore(link, "", HTTPMethod.GET, "", Me.Url, False, True, Plugin.Http.cookie, True)

            res2.Html = res2.Html.Substring(res2.Html.IndexOf("pagetext"))
            ' Adding 5 skips src=" so the URL runs up to the closing ">.
            res2.Html = res2.Html.Substring(res2.Html.IndexOf("src=""") + 5)
            urlfound = res2.Html.Substring(0, res2.Html.IndexOf(""">"))
            If urlfound.Contains("yourlayer.com/go.php") Then
                res2 = Plugin.Http.SendMore(urlfound, "", HTTPMethod.GET, "", Me.Url, False, True, Plugin.Http.cookie, True)
                res2.Html = res2.Html.Substring(res2.Html.IndexOf("<iframe"))
                res2.Html = res2.Html.Substring(res2.Html.IndexOf("src=""") + 5)
                urlfound = res2.Html.Substring(0, res2.Html.IndexOf(""">"))
            End If
            Me.Id.Add(urlfound)

        End While

    End Sub

    Public Overrides Function ParsePackageName(ByVal url As String) As String
        ' Ignores url and always gives the same package name.
        Return MyBase.ParsePackageName("Relink.us Links")
    End Function


End Class
