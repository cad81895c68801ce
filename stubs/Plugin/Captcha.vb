' Stand-in for the download manager's captcha dialog: the image is saved under
' captcha/<CaptchaFolder>/ and the code is typed at the console.
Imports System.IO
Imports System.Net

Namespace captcha

    Public Class Captcha

        Public Enum Status
            ''' <summary>A code was entered.</summary>
            Solved
            ''' <summary>No code: an empty line, the end of input, or an image that can't be loaded.</summary>
            Cancel
            Cancled = Cancel
            Fail = Cancel
            Failure = Cancel
            NoCodeFoundTryAgain = Cancel
            Querying
            NotSupported
        End Enum

        Public Code As String = ""
        ''' <summary>Shown beside the image, such as the question that the code answers.</summary>
        Public Message As String = ""

        Private ReadOnly url As String
        Private ReadOnly info As Global.Plugin.Plugin
        Private ReadOnly cookie As CookieContainer

        Public Sub New(ByVal url As String, ByVal info As Global.Plugin.Plugin, ByVal cookie As CookieContainer)
            Me.url = url
            Me.info = info
            Me.cookie = cookie
        End Sub

        ''' <param name="tries">How many times the image is asked for before the captcha fails; at least once.</param>
        Public Function CheckCaptcha(Optional ByVal tries As Integer = 1) As Status
            Dim image As Global.Plugin.Http.Result = Global.Plugin.Http.Retry(tries, Function() Global.Plugin.Http.SendMore(url, readHtml:=False, cookie:=cookie))
            Code = ""
            If image.Failure OrElse Not image.Response.ContentType.StartsWith("image/") Then Return Status.Cancel

            Dim folder As String = Path.Combine("captcha", info.CaptchaFolder)
            Directory.CreateDirectory(folder)
            Dim file As String = Path.Combine(folder, Date.Now.Ticks & "." & image.Response.ContentType.Substring(6).Split(";"c)(0))
            Using output As FileStream = IO.File.Create(file)
                image.Response.GetResponseStream().CopyTo(output)
            End Using
            image.Response.Close()

            Console.WriteLine("Captcha: " & Path.GetFullPath(file))
            If Message <> "" Then Console.WriteLine(Message)
            Console.Write("Code: ")
            Code = Console.ReadLine()
            If String.IsNullOrEmpty(Code) Then
                Code = ""
                Return Status.Cancel
            End If
            Return Status.Solved
        End Function

    End Class

End Namespace
