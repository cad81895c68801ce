''' <summary>
''' Describes the hotfile.com plugin to the host program: its display name, a search pattern
''' matching links that contain hotfile.com/dl, and a fixed key string.
''' </summary>
<System.Serializable()> _
Public Class Info
    Inherits Plugin.Plugin


    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "hotfile.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return New String() {"hotfile\.com\/dl"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "84hot23file2"
        End Get
    End Property

End Class
