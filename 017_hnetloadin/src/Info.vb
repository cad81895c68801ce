Imports Plugin

''' <summary>
''' Supplies the host's metadata to the plugin framework. Search holds regex patterns, and the one
''' shown selects the URLs this plugin handles.
''' </summary>
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            ' Names the folder associated with this host's captchas.
            Return "netload.in"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "netload.in"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The dot is escaped so the pattern matches it literally and no other character.
            Return New String() {"netload\.in/"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "4F11ZKkEzS"
        End Get
    End Property
End Class
