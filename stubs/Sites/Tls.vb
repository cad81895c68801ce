' Stand-in for the hosters' websites: the certificate that uploaded.to's https answers with. It is
' made with openssl once (a PKCS#12 that Mono can read) and trusted with Mono's cert-sync --user.
Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography.X509Certificates

Module Tls

    Private made As X509Certificate2
    Private ReadOnly guard As New Object

    Public Function Certificate() As X509Certificate2
        SyncLock guard
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "sites-stand-in")
            Dim pfx As String = Path.Combine(folder, "uploaded.to.pfx")
            If made Is Nothing AndAlso File.Exists(pfx) Then made = New X509Certificate2(pfx, "")
            If made Is Nothing OrElse made.NotAfter <= Date.Now.AddHours(1) Then
                Directory.CreateDirectory(folder)
                Run(folder, "openssl", "req -x509 -newkey rsa:2048 -nodes -subj /CN=uploaded.to -addext subjectAltName=DNS:uploaded.to " &
                    "-addext basicConstraints=critical,CA:TRUE -keyout key.pem -out cert.pem -days 30")
                Run(folder, "openssl", "pkcs12 -export -inkey key.pem -in cert.pem -out uploaded.to.pfx -passout pass: " &
                    "-keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1")
                Run(folder, "cert-sync", "--user cert.pem")
                made = New X509Certificate2(pfx, "")
            End If
            Return made
        End SyncLock
    End Function

    Private Sub Run(ByVal folder As String, ByVal program As String, ByVal arguments As String)
        Dim start As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Using process As Process = Diagnostics.Process.Start(start)
            process.StandardOutput.ReadToEnd()
            Dim errors As String = process.StandardError.ReadToEnd()
            process.WaitForExit()
            If process.ExitCode <> 0 Then Throw New InvalidOperationException(program & " " & arguments & ": " & errors)
        End Using
    End Sub

End Module
