' Plugin for qshare.com links: Info names the host and gives a regex for its download URLs, while
' Host turns such a URL into an open file response. GetReponse follows a redirect taken from the
' first page's script, then reads either a traffic wait time or a download link from the second
' page, and finally requests that link. Its three requests share dl.Cookie. ParseFileName works on
' the URL text alone, and CheckOnline on one page fetch.
Imports Plugin
Imports Plugin.Http
Imports System.IO

Public Class Info : Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "qshare.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "1be23d4723"
        End Get
    End Property

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "SampleAuthor"
        End Get
    End Property
    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The dot is escaped, so only a literal "qshare.com/get/" in a URL matches.
            Return New String() {"qshare\.com/get/"}
        End Get
    End Property
End Class

<System.SerializableAttribute()> _
Public Class Host : Inherits Plugin.Host
    Public Overrides Function GetReponse(ByVal dl As Download) As Host.Result
        Dim logger As New FileStream(("log/qshare_debuglog.txt"), FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        Dim writer As StreamWriter
        writer = New StreamWriter(logger)


        Dim r As New Plugin.Host.Result
        Try

            Dim res As Plugin.Http.Result
			r.Problem = Host.Problems.None
            dl.Log.Add(New LogEntry(Log.Satus.Info))    'Information eintragen
            'Erster Klick auf "FREE"
            res = SendMore(dl.Url, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, dl.Cookie, True) 'url, pc übernimmt die funktion, dl.cookie sind cookies die vorher eingestellt wurden       
            ' 19 is the length of `window.location = "`, so the text starts at the redirect
            ' target, and the next line cuts it at the closing quote.
            Dim downloadstart As String = res.Html.Substring(res.Html.IndexOf("window.location = """) + 19)  'hier ist die neue seite die kontaktiert werden muss
            downloadstart = downloadstart.Substring(0, downloadstart.IndexOf(""""))
            'Die neue seite
            res = SendMore(downloadstart, "", Plugin.Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString, False, True, dl.Cookie, True) 'die entscheidende zeile
            ' When free traffic runs out, the page gives the minutes left until reset, and the
            ' download is rescheduled instead of failed.
            If res.Html.Contains("is too big for your remaining free traffic") Then
            Dim temp As String 'temporäre Variable
            Dim wartezeit As Integer 'integer wegen des minuten bescheides
                ' 30 skips "free traffic will be reset in ". For "reset in 45 minutes", temp
                ' becomes "45" and DownloadAt becomes now plus 45 minutes, in ticks. If the text
                ' is not a number, Integer.Parse throws and the result is Unknown.
                temp = res.Html.Substring(res.Html.IndexOf("free traffic will be reset in ") + 30) 'So lange warten
                temp = temp.Substring(0, temp.IndexOf(" "))
                wartezeit = Integer.Parse(temp) 'ins integer uafzählen
                dl.Host.DownloadAt = DateTime.Now.AddMinutes(wartezeit).Ticks
                dl.Log.Add(New LogEntry(Log.Satus.Wait, temp + " minuten "))
                r.Problem = Host.Problems.Wait
                Return r
            End If

            'Link zusammen basteln
            Dim link As String = res.Html.Substring(res.Html.IndexOf("writeToPage('<A HREF=""") + 22)  'downlod link auslesen
            ' Offset 22 skips `writeToPage('<A HREF="`, and cutting at the next quote leaves only
            ' the href URL.
            link = link.Substring(0, link.IndexOf(""""))

            'Link aufrufen
            res = SendMore(link, "", Plugin.Http.HTTPMethod.GET, "", "", False, False, dl.Cookie, True)   'nochmal aufrufen

            'überprüfung ob html oder echt
            If res.Response.ContentType.StartsWith("text/html") Then 'html datei = Fehler
            ' An HTML reply means a page came back instead of the file. The response is closed
            ' because it is not passed on.
            r.Problem = Host.Problems.NoLink
            res.Response.Close()
            Return r
            End If

            'das letzte, überprüfungsschritt
            If res.Failure Then
            r.Problem = Host.Problems.ConnectionFailed
            Return r
            End If
            r.Problem = Host.Problems.None
            ' The response stays open, because the caller reads the file from it.
            r.Response = res.Response
            Return r

        Catch ex As Exception
            r.Problem = Host.Problems.Unknown
            Return r
        Finally
            ' Closing the writer also closes its FileStream, and this runs on every return path.
            writer.Close()
        End Try
    End Function

    Public Overrides Function ParseFileName(ByRef url As String) As String
        ' Example: ".../get/abc123/file.zip.html" becomes "abc123/file.zip.html", then
        ' "file.zip.html", then "file.zip".
        Dim temp As String = url.Substring(url.IndexOf("get/") + 4)
        temp = temp.Substring(temp.IndexOf("/") + 1)
        temp = temp.Substring(0, temp.IndexOf(".html"))
        Return temp
    End Function

    Public Overrides Function CheckOnline(ByVal dl As Download) As Boolean
        Dim res As Plugin.Http.Result = SendMore(dl.Url, "", Plugin.Http.HTTPMethod.GET, "", "", False, True, Nothing, True)
        ' The link counts as online unless the page contains "existiert nicht". No cookies are
        ' sent.
        Return (Not (res.Html.Contains("existiert nicht")))
    End Function

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            ' The property type is String, so the integer is converted to "1" on return.
            Return 1
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return -1
        End Get
    End Property


End Class
