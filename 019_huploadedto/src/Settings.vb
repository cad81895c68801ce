''' <summary>
''' Form that fills two text boxes from the plugin's stored "username" and "passwort" settings on
''' load and writes them back on Save; info must be set first.
''' </summary>
Public Class Settings
    Implements Plugin.PluginInterface.ISettings

    Public Property info As Plugin.Plugin

    Private Sub Settings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Boxes are reloaded only when either differs from its stored value.
        If Not txtUsername.Text = Me.info.Settings.Item("username") OrElse Not txtPasswort.Text = Me.info.Settings.Item("passwort") Then
            Me.txtUsername.Text = Me.info.Settings.Item("username")
            Me.txtPasswort.Text = Me.info.Settings.Item("passwort")
        End If

    End Sub

    Public Sub Save() Implements Plugin.PluginInterface.ISettings.Save
        Me.info.Settings.Item("username") = Me.txtUsername.Text
        Me.info.Settings.Item("passwort") = Me.txtPasswort.Text
    End Sub
End Class
