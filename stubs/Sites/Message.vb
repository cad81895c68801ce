' Stand-in for the hosters' websites: a request as the proxy reads it, and the answer it writes.
Imports System.Collections.Specialized
Imports System.IO
Imports System.Text
Imports System.Web

Public Class Request
    Public Method As String
    Public Url As Uri
    Public ReadOnly Headers As New NameValueCollection(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Cookies As New NameValueCollection
    Public Form As New NameValueCollection
    Public Query As NameValueCollection

    ''' <summary>Reads one request from the stream; Nothing when the stream ends first.</summary>
    Public Shared Function Read(ByVal stream As Stream, ByVal scheme As String) As Request
        Dim head As String = ReadHead(stream)
        If head Is Nothing Then Return Nothing
        Dim lines As String() = head.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim parts As String() = lines(0).Split(" "c)
        Dim request As New Request With {.Method = parts(0)}
        For Each line As String In lines.Skip(1)
            Dim colon As Integer = line.IndexOf(":"c)
            If colon > 0 Then request.Headers.Add(line.Substring(0, colon).Trim(), line.Substring(colon + 1).Trim())
        Next
        If request.Method = "CONNECT" Then
            request.Url = New Uri("https://" & parts(1) & "/")
            Return request
        End If
        request.Url = If(parts(1).StartsWith("/"), New Uri(scheme & "://" & request.Headers("Host") & parts(1)), New Uri(parts(1)))
        request.Query = HttpUtility.ParseQueryString(request.Url.Query)
        For Each pair As String In If(request.Headers("Cookie"), "").Split(";"c)
            Dim equals As Integer = pair.IndexOf("="c)
            If equals > 0 Then request.Cookies(pair.Substring(0, equals).Trim()) = pair.Substring(equals + 1).Trim()
        Next
        ' Only as many body bytes as Content-Length gives are read, so a chunked request body is
        ' not decoded, whereas an HTTP/1.1 server must accept chunked transfer coding.
        Dim length As Integer = CInt(If(request.Headers("Content-Length"), "0"))
        Dim body(length - 1) As Byte
        Dim done As Integer = 0
        While done < length
            Dim count As Integer = stream.Read(body, done, length - done)
            If count = 0 Then Exit While
            done += count
        End While
        ' Any body is parsed as a URL-encoded UTF-8 form whatever its Content-Type, so a
        ' multipart/form-data post yields no fields here, as it would on a real site.
        request.Form = HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body, 0, done))
        Return request
    End Function

    Private Shared Function ReadHead(ByVal stream As Stream) As String
        Dim head As New StringBuilder
        Do
            Dim b As Integer = stream.ReadByte()
            If b = -1 Then Return Nothing
            head.Append(ChrW(b))
        Loop Until head.Length >= 4 AndAlso head.ToString(head.Length - 4, 4) = vbCrLf & vbCrLf
        Return head.ToString()
    End Function

    ''' <summary>The path, without the leading slashes.</summary>
    Public ReadOnly Property Path As String
        Get
            Return Url.AbsolutePath.TrimStart("/"c)
        End Get
    End Property
End Class

Public Class Response
    Public Status As String = "200 OK"
    Public ContentType As String = "text/html; charset=utf-8"
    Public ReadOnly Headers As New List(Of String)
    Public Body As Byte() = {}

    Public Shared Function Page(ByVal html As String) As Response
        Return New Response With {.Body = Encoding.UTF8.GetBytes(html)}
    End Function

    ''' <summary>A hosted file's bytes, typed as a download.</summary>
    Public Shared Function File(ByVal hosted As FileInfo, Optional ByVal contentType As String = "application/octet-stream") As Response
        Dim answer As New Response With {.ContentType = contentType, .Body = IO.File.ReadAllBytes(hosted.FullName)}
        answer.Headers.Add("Content-Disposition: attachment; filename=""" & hosted.Name & """")
        Return answer
    End Function

    Public Shared Function Redirect(ByVal location As String) As Response
        Dim answer As New Response With {.Status = "302 Found"}
        answer.Headers.Add("Location: " & location)
        Return answer
    End Function

    Public Function WithCookie(ByVal name As String, ByVal value As String) As Response
        Headers.Add("Set-Cookie: " & name & "=" & value & "; path=/")
        Return Me
    End Function

    Public Sub Write(ByVal stream As Stream)
        Dim head As New StringBuilder
        head.Append("HTTP/1.1 " & Status & vbCrLf)
        head.Append("Content-Type: " & ContentType & vbCrLf)
        head.Append("Content-Length: " & Body.Length & vbCrLf)
        ' Each answer closes the connection, so one connection carries one request, whereas
        ' HTTP/1.1 keeps connections open by default.
        head.Append("Connection: close" & vbCrLf)
        For Each header As String In Headers
            head.Append(header & vbCrLf)
        Next
        head.Append(vbCrLf)
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(head.ToString())
        stream.Write(bytes, 0, bytes.Length)
        stream.Write(Body, 0, Body.Length)
        stream.Flush()
    End Sub
End Class
