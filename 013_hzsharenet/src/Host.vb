''' <summary>
''' Turns a file-host page URL into an open download response, and reports the file name and online
''' status to the plugin framework. GetReponse makes three requests in order, passing the download's
''' cookie container to each: it fetches the page, posts download=1 to the download path cut from
''' that page, and then requests the link rebuilt from a script array. ParseFileName sets the shared
''' online_check flag, and CheckOnline returns it, so CheckOnline reflects the last ParseFileName
''' call on this instance.
''' </summary>
<Serializable()> Public Class Host
    Inherits Plugin.Host

    Sub New()

    End Sub

    Public Overrides ReadOnly Property MaxFreeDownloads() As String
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property MaxPremimumDownloads() As String
        Get
            Return -1
        End Get
    End Property

    Private _logedin As Boolean = False
    Public Property Logedin() As Boolean
        Get
            Return _logedin
        End Get
        Set(ByVal value As Boolean)
            _logedin = value
        End Set
    End Property

    Public Overrides Function GetReponse(ByVal dl As Plugin.Download) As Plugin.Host.Result
        Dim _result As New Plugin.Host.Result
        _result.Problem = Plugin.Host.Problems.Unknown

        Dim _download_url As String = ""
        Dim _http As Plugin.Http.Result

        dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.SendingRequest))

        _http = Plugin.Http.SendMore(dl.Url.DecryptSecureString(), "", Plugin.Http.HTTPMethod.GET, "", dl.Url.DecryptSecureString(), False, True, dl.Cookie)


        ' This check runs before any slicing, because a missing-file page lacks the markers that
        ' the Substring calls below search for.
        If _http.Html.Contains("File Not Found") = True Then
            _result.Problem = Plugin.Host.Problems.Download_Not_Found
            dl.Log.Add(New Plugin.LogEntry(Plugin.Log.Satus.DownloadNotFound, "File not found!", Drawing.Color.IndianRed))
            Return _result
        End If


        ' The offset of 6 skips href plus the equals sign and the opening quote, so the rest
        ' starts at /download/. The path then ends at a quote followed by a space and s.
        _http.Html = _http.Html.Substring(_http.Html.LastIndexOf("href=" & ControlChars.Quote & "/download/") + 6)
        _download_url = _http.Html.Substring(0, _http.Html.IndexOf(ControlChars.Quote & " s"))
        _http = Plugin.Http.SendMore("http://www.zshare.net" & _download_url, "download=1", Plugin.Http.HTTPMethod.POST, "", "http://www.zshare.net" & _download_url, False, True, dl.Cookie)

        ' The offset of 7 skips Array( and the opening quote. The link is stored as quoted pieces
        ' joined by quote-comma-quote, so removing those separators rebuilds the URL: 'ht','tp'
        ' becomes http.
        _http.Html = _http.Html.Substring(_http.Html.LastIndexOf("Array(") + 7)
        _download_url = _http.Html.Substring(0, _http.Html.IndexOf("');"))
        _download_url = _download_url.Replace("','", "")


        _http = Plugin.Http.SendMore(_download_url, "", Plugin.Http.HTTPMethod.GET, "", _download_url, False, False, dl.Cookie)

        ' Only the failure of this last request becomes a result problem. On success, the caller
        ' gets the live response.
        If _http.Failure = True Then
            _result.Problem = Plugin.Host.Problems.Download_Not_Found
            Return _result
        End If

        _result.Response = _http.Response
        Return _result
    End Function

    ''' <summary>
    ''' The flag starts True. ParseFileName resets it to True and sets it False only on a File Not
    ''' Found page, so an exception leaves it True.
    ''' </summary>
    Dim online_check As Boolean = True
    Public Overrides Function CheckOnline(ByVal dl As Plugin.Download) As Boolean
        Return online_check
    End Function


    Public Overrides Sub Login(ByVal dl As Plugin.Download)

    End Sub


    Public Overrides Function ParseUrl(ByRef url As String) As String
        Return url
    End Function


    Public Overrides Function ParseFileName(ByRef url As String) As String
        Dim _FileName As String = url
        online_check = True
        Try
            Dim _http As Plugin.Http.Result = Plugin.Http.SendMoreTimes(url, "", Plugin.Http.HTTPMethod.POST, "", "", False, True)
            If _http.Html.IndexOf("Listening to") > 0 Then

                ' Listening to plus its trailing space is 13 characters, so the name runs from
                ' just after it to the next closing tag.
                Dim _html As String = _http.Html.Substring(_http.Html.IndexOf("Listening to ") + 13)
                _FileName = (_html.Substring(0, _html.IndexOf("</")))
                online_check = True

            ElseIf _http.Html.Contains("File Not Found") Then
                _FileName = url
                online_check = False
            End If

        Catch ex As Exception

        End Try
        Return _FileName
    End Function

End Class
