' Describes the plugin to the framework: its display name, regular-expression patterns for
' recognising links, a key string and a captcha folder name.
Imports Plugin
Imports Plugin.Http

<System.Serializable()> Public Class Info
    Inherits Plugin.Plugin


#Region "Plugin Info"

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "uploaded.to"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The dots are escaped, so the patterns match the literal host names; "ul\.to\/"
            ' catches short links such as "ul.to/abc".
            Return New String() {"uploaded\.to", "ul\.to\/"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "bHq4Gu1gma"
        End Get
    End Property

    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            Return "uploaded.to"
        End Get
    End Property

#End Region

End Class
