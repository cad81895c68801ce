''' <summary>
''' Registers the plugin's name, author and fixed key. Search gives a pattern with an escaped dot,
''' which matches URLs on the host that the Host class handles.
''' </summary>
Public Class Info
    Inherits Plugin.Plugin
    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "zshare.net"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return New String() {"zshare\.net"}
        End Get
    End Property
    Public Overrides ReadOnly Property Key() As String
        Get
            Return "v4TmEF1CA9"
        End Get
    End Property
End Class
