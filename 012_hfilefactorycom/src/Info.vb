''' <summary>
''' Describes the plugin to the host. The name and captcha folder are both the site's domain, and
''' Search holds a single regular expression in which the dot is escaped, so only a literal dot
''' matches. The author and key are fixed strings.
''' </summary>
Public Class Info
    Inherits Plugin.Plugin

#Region "Public Overrides Properties"
    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "filefactory.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Dim strS(0) As String
            strS(0) = "filefactory\.com"
            Return strS
        End Get
    End Property

    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            Return "filefactory.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "Fifacom2847"
        End Get
    End Property
#End Region
End Class
