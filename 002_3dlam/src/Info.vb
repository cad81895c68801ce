''' <summary>
''' Describes the plugin to the Plugin base class through overridden read-only properties, with
''' Search giving one regular-expression pattern, with an escaped dot, that matches the site's
''' download URLs.
''' </summary>
Public Class Info
	Inherits Plugin.Plugin

	Public Overrides ReadOnly Property Author() As String
		Get
               Return "Garritec"
		End Get
	End Property

	Public Overrides ReadOnly Property Key() As String
		Get
               Return "UxV8gp9wJt"
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
               Return "3.dl.am"
		End Get
	End Property

	Public Overrides ReadOnly Property Search() As String()
		Get
               Return New String() {"3dl\.am/download/"}
		End Get
	End Property
End Class
