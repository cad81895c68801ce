' Stand-in for the download manager's plug-in SDK: the base class of a file hoster's plug-in.
Imports System.Net

Namespace Plugin

    Public MustInherit Class Host

        ''' <summary>Why a download gave no file; each name that a plug-in reports is a value of its own.</summary>
        Public Enum Problems
            None
            NoProblem
            Unknown
            UnknownError
            Other
            PluginError
            SomethingWentWrong
            ConnectionFailed
            Download
            DownloadLimit
            DownloadLimitReached
            DownloadNotAvailible
            Download_Not_Found
            Download_failed
            FileIsNotAvailable
            FileNotFound
            FreeUserNeedsToWait
            HostNotReacable
            InvalidURL
            LimitReached
            LinkInvalid
            MaxDownload
            MaxDownloads
            MustWait
            NoDownload
            NoLink
            NoMoreDownloads
            NoServer
            Offline
            RetryImmediatly
            ServerNotAvailable
            ServerOrHostError
            SolveCaptcha
            TempFileLimit
            TempNotAvailable
            Temporarily
            TrafficLimit
            TryAgainLater
            Wait
            WaitTilDownload
            WrongCaptchaCode
            WrongUrl
            Wrong_Content
        End Enum

        Public Enum Type
            Free
            Premium
        End Enum

        ''' <summary>A Response is the file's open stream; without one, Problem says why.</summary>
        Public Structure Result
            Public Problem As Problems
            Public Response As HttpWebResponse
        End Structure

        Public Property Info As Plugin

        ''' <summary>Ticks of the time before which the hoster takes no further download.</summary>
        Public Property DownloadAt As Long

        Public MustOverride ReadOnly Property MaxFreeDownloads As String
        Public MustOverride ReadOnly Property MaxPremimumDownloads As String

        Public MustOverride Function GetReponse(ByVal dl As Download) As Result
        Public MustOverride Function CheckOnline(ByVal dl As Download) As Boolean
        Public MustOverride Function ParseFileName(ByRef url As String) As String

        Public Overridable Function ParseUrl(ByRef url As String) As String
            Return url
        End Function

        ''' <summary>Called before GetReponse; a hoster with accounts logs in here.</summary>
        Public Overridable Sub Login(ByVal dl As Download)
        End Sub

    End Class

End Namespace
