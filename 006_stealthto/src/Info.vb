' Describes the plugin to its host by overriding the base plugin's read-only properties with fixed
' values: an author and display name, a one-entry search pattern list, a key string, and the
' folder name handed over for captcha handling.
Imports Plugin

Public Class Info
    Inherits Plugin.Plugin

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "torlevio"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Stealth.to"
        End Get
    End Property

    Public Overrides ReadOnly Property Search() As String()
        Get
            ' The backslash keeps the dot literal if the host treats these entries as regular
            ' expressions.
            Return New String() {"stealth\.to"}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "sg6vfqm7Cn"
        End Get
    End Property

    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            Return "stealth.to"
        End Get
    End Property

End Class
