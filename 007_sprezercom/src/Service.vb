' Turns a folder page into decoded file links and adds each to Id. parse fetches the page, follows
' every get link and decodes the hex-entity address in that sub-page's src attribute. The other
' two overrides only pass values through.
Imports Plugin
Imports Plugin.Http
Imports System.Web
Imports System.Windows.Forms
Public Class Service
    Inherits Plugin.Service

#Region " Save Attribs on Start "

    ''' <summary>
    ''' Passes the worker argument through unchanged as its result.
    ''' </summary>
    Public Overrides Sub ermittle_thread(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim args As String = CStr(e.Argument)

        e.Result = args
    End Sub

#End Region

#Region " Parse / ParsePackageName "

    Public Overrides Sub parse()
        Dim link As String
        Dim i As Integer = 0

        Dim Result_1, Result_2 As Http.Result
        Dim key As String = ""

        Dim fileId As String

        ' URL

        Result_1 = Http.SendMore(Url, "", Http.HTTPMethod.GET, "", Url, False, True, Http.cookie, True)

        ' A deleted folder shows a message box and returns before anything is added to Id.
        If Result_1.Html.Contains("Datei gelöscht oder falscher Link") Then
            MessageBox.Show("File deleted / invalid link")
            Exit Sub
        End If


        ' 1. Zeile
        Do
            i = Result_1.Html.IndexOf("href=" & ControlChars.Quote & "get")
            If i = -1 Then Exit Do

            Result_1.Html = Result_1.Html.Substring(Result_1.Html.IndexOf("href=" & ControlChars.Quote & "get"))
            ' Skipping 6 characters drops href=" so the text starts at get. Trimming also moves
            ' the search past this match, so the loop ends when no matches remain.
            Result_1.Html = Result_1.Html.Substring(Result_1.Html.IndexOf("href=" & ControlChars.Quote & "get") + 6)

            fileId = Result_1.Html.Substring(0, Result_1.Html.IndexOf(ControlChars.Quote & ">"))
            Result_2 = Http.SendMore("http://www.sprezer.com/" & fileId, "", Http.HTTPMethod.GET, "", Url, False, True, Http.cookie, True)

            ' Key
            key = Result_2.Html.Substring(Result_2.Html.IndexOf("src=" & ControlChars.Quote) + 5)
            key = key.Substring(0, key.IndexOf(";" & ControlChars.Quote))
            ' Entities such as &#x68;&#x74 become the hex digits 6874 before being passed to
            ' HexToString.
            key = key.Replace("&#x", "")
            key = key.Replace(";", "")
            link = Http.HexToString(key)

            ' Link
            fileId = HttpUtility.HtmlDecode(link)
            Id.Add(fileId)

        Loop
    End Sub

    Public Overrides Function ParsePackageName(ByVal url As String) As String
        ' The url argument is ignored, so every package gets the same fixed name.
        Return MyBase.ParsePackageName("Sprezer Folder")
    End Function

#End Region

End Class
