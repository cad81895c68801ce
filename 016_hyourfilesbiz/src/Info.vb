''' <summary>
''' Describes the plugin to the framework: its author, display name, a fixed key string, and a
''' Search array with one regular-expression pattern whose escaped dot matches only a literal dot.
''' </summary>
Public Class Info
    Inherits Plugin.Plugin
    Implements Plugin.PluginInterface.IPlugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "Garritec"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "yourfiles.biz"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return New String() {"yourfiles\.biz"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "83JalC62"
        End Get
    End Property
End Class
