''' <summary>
''' Tells the host this plugin's name and key by overriding read-only Plugin.Plugin properties.
''' Search returns a one-element array with the pattern linkbucks\.com/link/, which picks the URLs
''' this plugin handles.
''' </summary>
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin

#Region " Properties "

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "linkbucks.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Dim s As String() = New String(0) {"linkbucks\.com/link/"}
            Return s
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "YOUR_PLUGIN_KEY"
        End Get
    End Property
#End Region

End Class
