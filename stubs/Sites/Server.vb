' Stand-in for the hosters' websites: the HTTP proxy on 127.0.0.1 that the plug-ins' requests reach
' through the runtime's proxy setting; each request is answered by the site that its host names.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Threading

Public Class Server
    Implements IDisposable

    Private ReadOnly listener As TcpListener
    Private ReadOnly sites As New Dictionary(Of String, Site)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>Listens on the settings' port (0: a free one, see Port).</summary>
    Public Sub New(ByVal settings As Settings)
        Add(settings, "fast-load.net", New FastLoad)
        Add(settings, "shragle.com", New Shragle)
        Add(settings, "bluehost.to", New Bluehost)
        Add(settings, "depositfiles.com", New DepositFiles)
        Add(settings, "hotfile.com", New Hotfile)
        Add(settings, "shareplace.com", New Shareplace)
        Add(settings, "filefactory.com", New FileFactory)
        Add(settings, "zshare.net", New ZShare)
        Add(settings, "yourfiles.biz", New YourFiles)
        Add(settings, "netload.in", New NetLoad)
        Add(settings, "qshare.com", New QShare)
        Add(settings, "uploaded.to", New Uploaded)
        Add(settings, "3dl.am", New DreiDl)
        Add(settings, "linkbucks.com", New LinkBucks)
        Add(settings, "stealth.to", New Stealth)
        Add(settings, "sprezer.com", New Sprezer)
        Add(settings, "relink.us", New Relink)
        Add(settings, "ddl-warez.org", New DdlWarez)
        Add(settings, "cryptload.info", New CryptLoad)
        Add(settings, "sceneload.to", New SceneLoad)
        Tls.Certificate()
        listener = New TcpListener(IPAddress.Loopback, settings.Port)
        listener.Start()
        Dim accepting As New Thread(AddressOf Accept) With {.IsBackground = True}
        accepting.Start()
    End Sub

    Private Sub Add(ByVal settings As Settings, ByVal domain As String, ByVal site As Site)
        site.Settings = settings
        sites(domain) = site
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub Accept()
        Try
            Do
                Dim client As TcpClient = listener.AcceptTcpClient()
                Dim serving As New Thread(Sub() Serve(client)) With {.IsBackground = True}
                serving.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Try
                Dim stream As Stream = client.GetStream()
                Dim request As Request = Request.Read(stream, "http")
                ' A real proxy relays a CONNECT tunnel's bytes to the named host until either side
                ' closes; here the tunnel's TLS ends at this server, which reads one request from
                ' it and answers that request itself.
                If request IsNot Nothing AndAlso request.Method = "CONNECT" Then
                    Dim established As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                    stream.Write(established, 0, established.Length)
                    Dim tunnel As New SslStream(stream, False)
                    tunnel.AuthenticateAsServer(Tls.Certificate())
                    stream = tunnel
                    request = Request.Read(stream, "https")
                End If
                If request Is Nothing Then Return
                Dim reply As Response = Answer(request)
                Console.WriteLine(Date.Now.ToString("HH:mm:ss") & " " & request.Method & " " & request.Url.ToString() & " -> " & reply.Status)
                reply.Write(stream)
            Catch ex As IOException
            Catch ex As System.Security.Authentication.AuthenticationException
            End Try
        End Using
    End Sub

    ''' <summary>The answer of the site that the request's host belongs to.</summary>
    Public Function Answer(ByVal request As Request) As Response
        Dim labels As String() = request.Url.Host.Split("."c)
        Dim domain As String = String.Join(".", labels.Skip(Math.Max(labels.Length - 2, 0)))
        Dim site As Site = Nothing
        ' A host that no site here answers for gets 502 instead of being forwarded to that host,
        ' as a real proxy would do.
        If Not sites.TryGetValue(domain, site) Then
            Return New Response With {.Status = "502 Bad Gateway", .Body = Text.Encoding.UTF8.GetBytes("No site answers as " & request.Url.Host)}
        End If
        Try
            Return site.Answer(request)
        Catch ex As Exception
            Console.Error.WriteLine(request.Url.ToString() & ": " & ex.ToString())
            Return New Response With {.Status = "500 Internal Server Error"}
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub
End Class
