''' <summary>
''' Supplies the descriptive values the plugin base class reads: a display name, an author, a key
''' string, and a one-element array of regular expressions matching the detail-page URLs this plugin
''' handles.
''' </summary>
Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ddl-warez.org"
        End Get
    End Property

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "Nachtfalke"
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "mpAVESv8HS"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            Return {"ddl-warez\.org/detail\.php"}
        End Get
    End Property

End Class
