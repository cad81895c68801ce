''' <summary>
''' Describes this plugin to its loader: an author, a display name, a regular expression matching
''' the host's domain that picks which URLs the plugin handles, and a fixed key string.
''' </summary>
<Serializable()> Public Class Info : Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "devuser"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "bluehost.to"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return New String() {"bluehost\.to\/"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "bh273ohs62"
        End Get
    End Property
End Class
