''' <summary>
''' Describes the plugin with fixed author, name and key values. Its Search list holds one regular
''' expression, which matches urls containing "shareplace.com/?".
''' </summary>
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "plugindev"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "shareplace.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return New String() {"shareplace\.com\/\?"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "SHApla488f"
        End Get
    End Property

End Class
