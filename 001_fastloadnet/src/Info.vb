Imports Plugin

''' <summary>
''' Fills in the base Plugin.Plugin's read-only properties with fixed strings, so each instance
''' reports the same values; the Serializable attribute lets .NET serialization write instances out.
''' </summary>
<Serializable()> _
Public Class Info
    Inherits Plugin.Plugin


#Region "Properties"

    Public Overrides ReadOnly Property Author() As String
        Get
            Return "jsample"
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "fast-load.net"
        End Get
    End Property

    ''' <summary>
    ''' The dots and question mark are escaped so they match literally, and the pattern has no
    ''' anchors, so it matches anywhere in a URL and stops at "pid=", leaving any id after it.
    ''' </summary>
    Public Overrides ReadOnly Property Search() As String()
        Get
            ' Accepts one or two slashes after the domain, e.g. fast-load.net/index.php?pid=1
            ' and fast-load.net//index.php?pid=1.
            Return New String() {"fast-load\.net(\/|\/\/)index\.php\?pid\="}
        End Get
    End Property

    Public Overrides ReadOnly Property Key() As String
        Get
            Return "BBA839Hs"
        End Get
    End Property

    ''' <summary>
    ''' Returns the same text as Name.
    ''' </summary>
    Public Overrides ReadOnly Property CaptchaFolder() As String
        Get
            Return "fast-load.net"
        End Get
    End Property


#End Region


End Class
