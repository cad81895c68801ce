' Stand-in for the download manager's plug-in SDK: a download, its package options and its log.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Security

Namespace Plugin

    Public Class Download
        Public Property Url As SecureUrl
        Public Property Cookie As Net.CookieContainer
        Public Property Log As New Log
        Public Property Status As New DownloadStatus
        Public Property Host As Host
        Public Property Package As New Package
        Public Property PartialContent As Boolean = True
    End Class

    ''' <summary>A link kept encrypted in memory; it reads as the plain link where a String is wanted.</summary>
    Public Class SecureUrl
        Private ReadOnly secret As New SecureString

        Public Sub New(ByVal url As String)
            For Each c As Char In url
                secret.AppendChar(c)
            Next
            secret.MakeReadOnly()
        End Sub

        Public Function DecryptSecureString() As String
            Dim plain As IntPtr = Marshal.SecureStringToGlobalAllocUnicode(secret)
            Try
                Return Marshal.PtrToStringUni(plain)
            Finally
                Marshal.ZeroFreeGlobalAllocUnicode(plain)
            End Try
        End Function

        Public Shared Widening Operator CType(ByVal url As String) As SecureUrl
            Return New SecureUrl(url)
        End Operator

        Public Shared Widening Operator CType(ByVal url As SecureUrl) As String
            Return url.DecryptSecureString()
        End Operator
    End Class

    Public Class DownloadStatus
        Public Property Start As Date
        ''' <summary>The end of the wait that the plug-in is in.</summary>
        Public Property WaitTo As Date
    End Class

    Public Class Package
        Public Property Options As New DownloadOption
    End Class

    Public Class DownloadOption
        Public Property Passwort As String = ""
        Public Property Type As Host.Type = Host.Type.Free
    End Class

    Public Class Log
        Inherits List(Of LogEntry)

        Public Enum Satus
            Captcha
            Connect
            Countdown
            DownloadNotFound
            ErrorMessage
            Extended
            Failed
            Info
            Information
            Init
            LimitReached
            Other
            Parse
            Problem
            Queue
            SendingRequest
            Start
            Success
            Wait
            Waiting
            WaitingPage
        End Enum
    End Class

    Public Class LogEntry
        Public ReadOnly Property Status As Log.Satus
        Public ReadOnly Property Text As String
        Public ReadOnly Property Color As Color

        Public Sub New(ByVal status As Log.Satus, Optional ByVal text As String = "", Optional ByVal color As Color = Nothing)
            Me.Status = status
            Me.Text = text
            Me.Color = color
        End Sub
    End Class

End Namespace
