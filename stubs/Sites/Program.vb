' Stand-in for the hosters' websites: starts the proxy that answers as every site.
' Sites [--port N] [--captcha CODE] [--account USER PASSWORD] FOLDER
Module Program

    Function Main(ByVal args As String()) As Integer
        Dim settings As New Settings
        Dim i As Integer = 0
        While i < args.Length - 1
            Select Case args(i)
                Case "--port" : settings.Port = CInt(args(i + 1))
                Case "--captcha" : settings.CaptchaCode = args(i + 1)
                Case "--account"
                    If i >= args.Length - 2 Then Exit While
                    settings.User = args(i + 1)
                    settings.Password = args(i + 2)
                    i += 1
                Case Else : Exit While
            End Select
            i += 2
        End While
        If i <> args.Length - 1 OrElse Not IO.Directory.Exists(args(i)) Then
            Console.WriteLine("Usage: Sites [--port N] [--captcha CODE] [--account USER PASSWORD] FOLDER")
            Return 2
        End If
        settings.Folder = args(i)
        Using server As New Server(settings)
            Console.WriteLine("The sites answer on http://127.0.0.1:" & server.Port & " for the files in " & IO.Path.GetFullPath(settings.Folder) & "; captcha code " & settings.CaptchaCode & ", account " & settings.User & " / " & settings.Password)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
        Return 0
    End Function

End Module
