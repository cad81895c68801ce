' Stand-in for the download manager's plug-in SDK: the base class of a link-folder plug-in.
Imports System.ComponentModel

Namespace Plugin

    Public MustInherit Class Service

        ''' <summary>The folder's link.</summary>
        Public Property Url As String
        ''' <summary>What parse collects; each entry is handed to ermittle_thread, whose result is a link.</summary>
        Public Property Id As New List(Of String)
        Public Property Info As Plugin
        Public Property Options As New DownloadOption

        Public MustOverride Sub parse()
        Public MustOverride Sub ermittle_thread(ByVal sender As Object, ByVal e As DoWorkEventArgs)

        Public Overridable Function ParsePackageName(ByVal url As String) As String
            Return url
        End Function

    End Class

End Namespace
