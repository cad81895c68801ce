' Stand-in for the download manager's plug-in SDK: the plug-ins' HTTP requests. Real requests
' with HttpWebRequest, which takes the runtime's proxy setting (http_proxy under Mono).
Imports System.Collections.Specialized
Imports System.IO
Imports System.Net
Imports System.Text

Namespace Plugin

    Public Class Http

        Public Enum HTTPMethod
            [GET]
            POST
        End Enum

        Public Class Result
            ''' <summary>The page's text; "" when nothing was read.</summary>
            Public Html As String = ""
            Public Response As HttpWebResponse
            ''' <summary>The request failed; Response holds the error reply where there was one.</summary>
            Public Failure As Boolean
        End Class

        ''' <summary>The cookies that the link-folder plug-ins share.</summary>
        Public Shared cookie As New CookieContainer

        ''' <param name="contentType">The type of the POST body; "" for a url-encoded form.</param>
        ''' <param name="keepAlive">Whether the connection is kept open for the next request.</param>
        ''' <param name="readHtml">Whether a text reply is read into Html; any other reply stays unread.</param>
        ''' <param name="cookie">The cookies sent and kept; Nothing sends none.</param>
        Public Shared Function SendMore(ByVal url As String, Optional ByVal post As String = "", Optional ByVal method As HTTPMethod = HTTPMethod.GET, Optional ByVal contentType As String = "", Optional ByVal referer As String = "", Optional ByVal keepAlive As Boolean = False, Optional ByVal readHtml As Boolean = True, Optional ByVal cookie As CookieContainer = Nothing, Optional ByVal autoRedirect As Boolean = True) As Result
            Dim res As New Result
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = method.ToString()
            request.KeepAlive = keepAlive
            request.AllowAutoRedirect = autoRedirect
            request.CookieContainer = cookie
            If referer <> "" Then request.Referer = referer
            Try
                If method = HTTPMethod.POST Then
                    Dim body As Byte() = Encoding.UTF8.GetBytes(post)
                    request.ContentType = If(contentType = "", "application/x-www-form-urlencoded", contentType)
                    request.ContentLength = body.Length
                    Using stream As Stream = request.GetRequestStream()
                        stream.Write(body, 0, body.Length)
                    End Using
                End If
                res.Response = CType(request.GetResponse(), HttpWebResponse)
            Catch ex As WebException
                res.Failure = True
                res.Response = TryCast(ex.Response, HttpWebResponse)
            End Try
            If readHtml AndAlso res.Response IsNot Nothing AndAlso res.Response.ContentType.StartsWith("text/") Then
                Using reader As New StreamReader(res.Response.GetResponseStream(), TextEncoding(res.Response.ContentType))
                    res.Html = reader.ReadToEnd()
                End Using
            End If
            Return res
        End Function

        ''' <summary>SendMore, asked again while it fails, up to three times in all.</summary>
        Public Shared Function SendMoreTimes(ByVal url As String, Optional ByVal post As String = "", Optional ByVal method As HTTPMethod = HTTPMethod.GET, Optional ByVal contentType As String = "", Optional ByVal referer As String = "", Optional ByVal keepAlive As Boolean = False, Optional ByVal readHtml As Boolean = True, Optional ByVal cookie As CookieContainer = Nothing, Optional ByVal autoRedirect As Boolean = True) As Result
            Return Retry(3, Function() SendMore(url, post, method, contentType, referer, keepAlive, readHtml, cookie, autoRedirect))
        End Function

        ''' <summary>The request, made again while it fails, up to the given number of times in all (at least once).</summary>
        Friend Shared Function Retry(ByVal times As Integer, ByVal request As Func(Of Result)) As Result
            Dim res As Result = request()
            For attempt As Integer = 2 To times
                If Not res.Failure Then Exit For
                Threading.Thread.Sleep(500)
                res = request()
            Next
            Return res
        End Function

        ''' <summary>The values as a url-encoded form: a=1&amp;b=2.</summary>
        Public Shared Function Parameter(ByVal values As NameValueCollection) As String
            Dim pairs As New List(Of String)
            For Each key As String In values.AllKeys
                pairs.Add(Uri.EscapeDataString(key) & "=" & Uri.EscapeDataString(If(values(key), "")))
            Next
            Return String.Join("&", pairs)
        End Function

        ''' <summary>Each two hex digits become one character: "6874" gives "ht".</summary>
        Public Shared Function HexToString(ByVal hex As String) As String
            Dim text As New StringBuilder
            For i As Integer = 0 To hex.Length - 2 Step 2
                text.Append(ChrW(Convert.ToInt32(hex.Substring(i, 2), 16)))
            Next
            Return text.ToString()
        End Function

        Private Shared Function TextEncoding(ByVal contentType As String) As Encoding
            Dim at As Integer = contentType.IndexOf("charset=", StringComparison.OrdinalIgnoreCase)
            If at = -1 Then Return Encoding.UTF8
            Try
                Return Encoding.GetEncoding(contentType.Substring(at + 8).Trim(""""c, " "c))
            Catch ex As ArgumentException
                Return Encoding.UTF8
            End Try
        End Function

    End Class

End Namespace
