Imports Plugin

''' <summary>
''' Represents a Plugin and holds all necessary data
''' </summary>
<Serializable()> Public Class Info
    Inherits Plugin.Plugin

#Region "Public Properties"
    ''' <summary>
    ''' Name of the Plugin
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            ' The same text is passed as a literal in Service.ParsePackageName, so change both
            ' together.
            Return "Sceneload.to"
        End Get
    End Property

    ''' <summary>
    ''' Author of the Plugin
    ''' </summary>
    Public Overrides ReadOnly Property Author() As String
        Get
            Return "raldarel"
        End Get
    End Property

    ''' <summary>
    ''' List of Regular expressions to search in DLC links
    ''' </summary>
    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The dots and slashes are escaped, so this matches any link containing
            ' "sceneload.to/download/".
            Return New String() {"sceneload\.to\/download\/"}
        End Get
    End Property

    ''' <summary>
    ''' Unique key for the plugin
    ''' </summary>
    Public Overrides ReadOnly Property Key() As String
        Get
            Return "SC453Lo83D"
        End Get
    End Property
#End Region
End Class
