''' <summary>
''' Serializable metadata the host reads for the relink.us plugin: a fixed author, display name and
''' key string, plus one regular-expression pattern for relink.us go.php?id= addresses.
''' </summary>
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As System.String
        Get
            Return "plugindev"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As System.String
        Get
            Return "relink.us"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As System.String()
        Get
            Return New String() {"relink\.us\/go\.php\?id\="}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As System.String
        Get
            Return "RM23NAL4s"
        End Get
    End Property
End Class
