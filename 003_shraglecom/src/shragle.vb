' Adds shragle.com support to the plugin host: Info names the plugin and the URL pattern it
' claims, and Host does the work for each download. GetReponse loads the file page and stops with
' a timed wait if the page reports the 100MB-in-10-minutes limit. Otherwise it reads the fileID
' and dlSession form values and the download form's action URL, then posts them back using the
' same dl.Cookie. ParseFileName and CheckOnline each fetch the page again on their own, without
' the download's cookie.
Imports Plugin
Imports System.Collections.Specialized
Imports System.Security.Cryptography


Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "shragle.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "SampleAuthor"
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "3cee47f9bc5"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The escaped dot marks this as a regular expression pattern, not a plain substring.
            Return {"shragle\.com/files/"}
        End Get
    End Property

End Class

<Serializable()> _
Public Class Host
    Inherits Plugin.Host

    Public Overrides Function GetReponse(ByVal dl As Download) As Result
        Dim result As New Host.Result
        ' Starts as Unknown, so any exception caught below returns Unknown.
        result.Problem = Host.Problems.Unknown
        Try
            Dim h As Http.Result

            dl.Log.Add(New LogEntry(Log.Satus.Connect))

            h = Http.SendMore(dl.Url, "", Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True)

            If (h.Html.Contains("Sie haben innerhalb der letzten 10 Minuten mehr als 100MB heruntergeladen.")) Then
                ' The offset 17 is the length of "Bitte warten Sie ". For example, "Bitte warten
                ' Sie 7 Minuten" gives s = "7", and DownloadAt becomes now plus 7 minutes, in
                ' ticks.
                Dim s As String = h.Html.Substring(h.Html.IndexOf("Bitte warten Sie ") + 17)
                s = s.Substring(0, s.IndexOf(" "))
                Dim i As Integer = Integer.Parse(s)
                dl.Host.DownloadAt = Date.Now.AddMinutes(i).Ticks
                dl.Log.Add(New LogEntry(Log.Satus.Wait, s & " minutes "))
                result.Problem = Host.Problems.Temporarily
                Return result
            End If

            ' Each offset (15, 18, 22) is the length of the quoted marker, so Substring starts
            ' right after the opening quote of the value. The next line then cuts at the closing
            ' quote.
            Dim fileid As String = h.Html.Substring(h.Html.IndexOf("fileID"" value=""") + 15)
            fileid = fileid.Substring(0, fileid.IndexOf(""""))

            Dim dlSession As String = h.Html.Substring(h.Html.IndexOf("dlSession"" value=""") + 18)
            dlSession = dlSession.Substring(0, dlSession.IndexOf(""""))

            Dim url As String = h.Html.Substring(h.Html.IndexOf("id=""download"" action=""") + 22)
            url = url.Substring(0, url.IndexOf(""""))

            Dim PostR As New Specialized.NameValueCollection
            PostR.Add("fileID", fileID)
            PostR.Add("dlSession", dlSession)
            PostR.Add("lang", "de")
            PostR.Add("userID", "")
            PostR.Add("password", "")
            PostR.Add("submit", "Download")
            Dim postrB As String = Http.Parameter(PostR)

            ' The POST sends the same dl.Cookie as the page request, so any session the first
            ' response set carries over.
            h = Http.SendMore(url, postrB, Http.HTTPMethod.POST, "", dl.Url.DecryptSecureString, False, False, dl.Cookie, True)

            ' An HTML reply instead of file content is reported as TempFileLimit. This check runs
            ' before the Failure check.
            If (h.Response.ContentType.StartsWith("text/html")) Then
                result.Problem = Host.Problems.TempFileLimit
                Return result
            End If

            If (h.Failure) Then
                result.Problem = Host.Problems.ServerOrHostError
                Return result
            End If

            ' On success, Problem stays Unknown, and the caller uses the returned Response.
            result.Problem = Host.Problems.Unknown
            result.Response = h.Response
            Return result

        Catch ex As Exception
            Return result
        End Try
    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim Result As String

        Dim re_src As Http.Result = Http.SendMore(url, "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)

        ' Takes the text of the first h2 element as the file name. If there is no closing tag,
        ' Substring throws, because there is no Try here.
        Result = re_src.Html.Substring(re_src.Html.IndexOf("<h2>") + 4)
        Result = Result.Substring(0, Result.IndexOf("</h2>"))

        ParseFileName = Result
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Download) As Boolean
        Dim re_src As Http.Result = Http.SendMore(dl.Url, "", Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        ' Any page without the German "file not found" sentence counts as online.
        Return Not re_src.Html.Contains("Die von Ihnen gewählte Datei wurde nicht gefunden.")
    End Function

    Public Overrides ReadOnly Property MaxPremimumDownloads As String
        Get
            Return -1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxFreeDownloads As String
        Get
            Return 1
        End Get
    End Property

End Class
