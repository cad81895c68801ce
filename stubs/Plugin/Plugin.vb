' Stand-in for the download manager's plug-in SDK: the base class of every plug-in's Info,
' and the interfaces that the manager knows its plug-ins by.
Imports System.Collections.Specialized

Namespace Plugin.PluginInterface

    Public Interface IPlugin
    End Interface

    ''' <summary>A plug-in's page in the manager's options; Save keeps what was edited.</summary>
    Public Interface ISettings
        Sub Save()
    End Interface

End Namespace

Namespace Plugin

    Public MustInherit Class Plugin
        Implements PluginInterface.IPlugin

        Public MustOverride ReadOnly Property Author As String
        Public MustOverride ReadOnly Property Name As String
        Public MustOverride ReadOnly Property Key As String
        ''' <summary>Regular expressions; a link that one of them matches belongs to this plug-in.</summary>
        Public MustOverride ReadOnly Property Search As String()

        ''' <summary>The folder under captcha/ where this plug-in's captcha images are kept.</summary>
        Public Overridable ReadOnly Property CaptchaFolder As String
            Get
                Return Name
            End Get
        End Property

        ''' <summary>The plug-in's stored options, such as "username" and "passwort".</summary>
        Public Property Settings As New NameValueCollection

        Public Property Language As New Language

    End Class

    ''' <summary>The manager's texts in the user's language.</summary>
    Public Class Language

        ''' <summary>The manager's translations are not part of this stand-in: a key stands for its own text.</summary>
        Public Function Text(ByVal key As String) As String
            Return key
        End Function

    End Class

End Namespace
