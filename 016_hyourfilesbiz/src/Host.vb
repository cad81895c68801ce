' Resolves a hosted-file page into a download response for the plugin framework. GetReponse
' requests the page with the download's cookie and returns a non-HTML reply directly. Otherwise it
' reads the HTML for a document.location redirect and requests that target without cookies.
' ParseFileName and CheckOnline each send their own request and search the returned HTML text.
Imports System.IO
Imports Plugin
Imports Plugin.PluginInterface

<Serializable()> _
Public Class Host
    Inherits Plugin.Host
    Private Const ERROR_NOTFOUND As String = "File not found"

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return -1
        End Get
    End Property

    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim result As New Plugin.Host.Result
        Dim resp As Http.Result = Nothing
        Dim sr As StreamReader

        With result
            ' Problem starts as MaxDownload, which is also what both success paths return
            ' alongside a Response; each failure branch overwrites it before returning.
            .Problem = Problems.MaxDownload

            dl.Log.Add(New LogEntry(Log.Satus.Start))
            'GET
            Dim link As String
            resp = Http.SendMore(dl.Url, "", Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)
            If resp.Failure Then .Problem = Problems.Unknown : Return result
            If Not resp.Response.ContentType.StartsWith("text/html") Then
                .Response = resp.Response : .Problem = Problems.MaxDownload : Return result
            End If
            'Redirect
            sr = New StreamReader(resp.Response.GetResponseStream)
            resp.Html = sr.ReadToEnd() : sr.Close()
            If Not resp.Html.Contains("document.location=""") Then .Problem = Problems.FileNotFound : Return result

            link = resp.Html.Substring(resp.Html.IndexOf("document.location=""") + 19)
            link = link.Substring(0, link.IndexOf(""""))
            'Dl link
            resp = Http.SendMore(link, "", Http.HTTPMethod.GET, "", "", False, False, Nothing, True)
            If resp.Failure Then .Problem = Problems.Unknown : Return result
        End With
        result.Problem = Problems.MaxDownload : result.Response = resp.Response
        Return result
    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim res As Http.Result = Http.SendMore(url, "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        Dim filename As String
        ' Adding 6 skips the "&name=" marker itself; the file name runs up to the next double
        ' quote.
        res.Html = res.Html.Substring(res.Html.IndexOf("&name=") + 6)
        filename = res.Html.Substring(0, res.Html.IndexOf(""""))
        Return filename
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Dim result As Http.Result = Http.SendMore(dl.Url, "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        ' A page showing the transfer notice counts as offline; any other page counts as online.
        Return (Not result.Html.Contains("Please wait while we transfer you..."))

    End Function
End Class
