Imports Plugin

''' <summary>
''' Describes the depositfiles.com plugin by overriding the base Plugin's read-only properties with
''' fixed string values: a display name, one regular expression for spotting the host in URLs, a key
''' string, and a folder name returned as CaptchaFolder.
''' </summary>
Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "Garritec"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "depositfiles.com"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            ' Search holds regular expressions, and the escaped dot matches only a literal dot in
            ' depositfiles.com/.
            Return New String() {"depositfiles\.com/"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "2ESxRUBC9q"
        End Get
    End Property

    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            ' This returns the same text as Name, so both properties hold identical strings.
            Return "depositfiles.com"
        End Get
    End Property
End Class
