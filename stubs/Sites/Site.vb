' Stand-in for the hosters' websites: what every site shares, the hosted files, tokens and captchas.
Imports System.Collections.Concurrent
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>The stand-in's settings.</summary>
Public Class Settings
    ''' <summary>The folder whose files (and link folders) the sites host; a file's name is its id.</summary>
    Public Folder As String = "."
    Public Port As Integer = 8080
    ''' <summary>The code that every captcha image shows and every site expects.</summary>
    Public CaptchaCode As String = "4711"
    ''' <summary>Where stealth.to's crosshair image shows its mark.</summary>
    Public Crosshair As New Point(140, 40)
    ''' <summary>The premium account that netload.in and uploaded.to accept.</summary>
    Public User As String = "kunde"
    Public Password As String = "geheim"
End Class

''' <summary>A link folder: a text file in the hosted folder, one link a line, with the password in a
''' first line "Passwort: X" where the folder has one. Its file name is its id and its name.</summary>
Public Class LinkFolder
    Public Name As String
    Public Password As String = ""
    Public Links As New List(Of String)
End Class

Public MustInherit Class Site
    ''' <summary>The seconds of each countdown that a site sets.</summary>
    Protected Const Countdown As Integer = 1

    ''' <summary>The stand-in's settings, which the server hands each site.</summary>
    Friend Settings As Settings
    Private ReadOnly tokens As New ConcurrentDictionary(Of String, String)
    Private Shared ReadOnly secret As New HMACSHA256()

    ''' <summary>The site's answer to one request.</summary>
    Public MustOverride Function Answer(ByVal request As Request) As Response

    ''' <summary>The hosted file with this id, or Nothing.</summary>
    Protected Function Hosted(ByVal id As String) As FileInfo
        If String.IsNullOrEmpty(id) OrElse id.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return Nothing
        Dim file As New FileInfo(Path.Combine(Settings.Folder, id))
        Return If(file.Exists, file, Nothing)
    End Function

    ''' <summary>The hosted link folder with this id, or Nothing.</summary>
    Protected Function Folder(ByVal id As String) As LinkFolder
        Dim file As FileInfo = Hosted(id)
        If file Is Nothing Then Return Nothing
        Dim found As New LinkFolder With {.Name = file.Name}
        For Each line As String In IO.File.ReadAllLines(file.FullName)
            If line.StartsWith("Passwort: ") AndAlso found.Links.Count = 0 Then
                found.Password = line.Substring(10).Trim()
            ElseIf line.Trim() <> "" Then
                found.Links.Add(line.Trim())
            End If
        Next
        Return found
    End Function

    Protected Shared Function Size(ByVal file As FileInfo) As String
        Return file.Length & " Bytes"
    End Function

    ''' <summary>An XHTML page, as the sites of the time served them.</summary>
    Protected Shared Function Page(ByVal title As String, ByVal body As String) As Response
        Return Response.Page("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbLf &
            "<html><head><title>" & title & "</title></head>" & vbLf & "<body>" & vbLf & body & vbLf & "</body></html>")
    End Function

    Protected Shared Function NotFound() As Response
        Dim answer As Response = Page("404 Not Found", "<h1>Not Found</h1>")
        answer.Status = "404 Not Found"
        Return answer
    End Function

    ''' <summary>A new token that stands for the id until the stand-in stops.</summary>
    Protected Function Issue(ByVal id As String) As String
        Dim token As String = Guid.NewGuid().ToString("N").Substring(0, 16)
        tokens(token) = id
        Return token
    End Function

    ''' <summary>The id that the token was issued for, or Nothing.</summary>
    Protected Function Redeem(ByVal token As String) As String
        Dim id As String = Nothing
        If token IsNot Nothing Then tokens.TryGetValue(token, id)
        Return id
    End Function

    ''' <summary>The file for a download address that ends in TOKEN/ID, where the token was issued for that id.</summary>
    Protected Function Release(ByVal tokenAndId As String, Optional ByVal contentType As String = "application/octet-stream") As Response
        Dim parts As String() = tokenAndId.Split("/"c)
        Dim file As FileInfo = If(parts.Length = 2, Hosted(parts(1)), Nothing)
        If file IsNot Nothing AndAlso Redeem(parts(0)) = file.Name Then Return Response.File(file, contentType)
        Return NotFound()
    End Function

    ''' <summary>A keyed hash of the text, so that a site knows the values it gave out.</summary>
    Protected Shared Function Sign(ByVal text As String) As String
        SyncLock secret
            Return BitConverter.ToString(secret.ComputeHash(Encoding.UTF8.GetBytes(text))).Replace("-", "").Substring(0, 20).ToLowerInvariant()
        End SyncLock
    End Function

    ''' <summary>A white PNG of the given size with what draw paints on it.</summary>
    Protected Shared Function Png(ByVal width As Integer, ByVal height As Integer, ByVal draw As Action(Of Graphics)) As Response
        Using image As New Bitmap(width, height), g As Graphics = Graphics.FromImage(image), bytes As New MemoryStream
            g.Clear(Color.White)
            draw(g)
            image.Save(bytes, ImageFormat.Png)
            Return New Response With {.ContentType = "image/png", .Body = bytes.ToArray()}
        End Using
    End Function

    ''' <summary>A PNG with the text drawn into it.</summary>
    Protected Shared Function Picture(ByVal text As String) As Response
        Return Png(120, 40,
            Sub(g As Graphics)
                Using font As New Font(FontFamily.GenericSansSerif, 16)
                    g.DrawString(text, font, Brushes.Black, 8, 6)
                End Using
            End Sub)
    End Function

    Protected Function CaptchaImage() As Response
        Return Picture(Settings.CaptchaCode)
    End Function

    Protected Function IsAccount(ByVal user As String, ByVal password As String) As Boolean
        Return user = Settings.User AndAlso password = Settings.Password
    End Function

    Protected Function CaptchaSolved(ByVal code As String) As Boolean
        Return code = Settings.CaptchaCode
    End Function
End Class
