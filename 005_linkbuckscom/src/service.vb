' Resolves a linkbucks.com link page to its target address. parse fetches the page at Url, finds
' the first anchor after the "Site will load" text, and adds its href to Id.
Imports System.ComponentModel
Imports System.IO

Public Class Service
    Inherits Plugin.Service

    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim Url As Object = CStr(e.Argument)
        e.Result = Url
    End Sub

    Public Overrides Sub parse()
        Dim link As String

        Dim result As Plugin.Http.Result
        Dim postdata As String = ""
        Dim tmp_url As String = Url

        result = Plugin.Http.SendMore(tmp_url, postdata, Plugin.Http.HTTPMethod.GET, "", Url, False, True, Plugin.Http.cookie, True)
        Url = tmp_url

        result.Html = result.Html.Substring(result.Html.IndexOf("Site will load"))
        ' The offset of 9 skips the nine characters of <a href=", so the cut starts at the URL.
        result.Html = result.Html.Substring(result.Html.IndexOf("<a href=""") + 9)
        link = result.Html.Substring(0, result.Html.IndexOf(""" id"))
        If link.Contains("LinkNotFound") Then
            Id.Add("http://File not found")
            Return
        End If

        Id.Add(link)
    End Sub

    ''' <summary>
    ''' The url argument is ignored, so every link gets the same package name.
    ''' </summary>
    Public Overrides Function ParsePackageName(ByVal url As String) As String
        Return MyBase.ParsePackageName("Linkbucks.com Link")
    End Function

End Class
