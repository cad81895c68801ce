' Describes the plugin to its host through fixed read-only values: display name, author, key
' string and the URL patterns it handles.
Imports Plugin
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin


#Region " Attribute "

    Public Overrides ReadOnly Property Author() As System.String
        Get
            Return "Jon Doe"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As System.String
        Get
            Return "sprezer.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As System.String()
        Get
            ' The escaped dot and slash make this pattern match links containing the site name
            ' followed by /file.
            Return New String() {"sprezer\.com\/file"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As System.String
        Get
            Return "99slSpr2cm"
        End Get
    End Property

#End Region


End Class
