<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Settings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grpRapidShare = New System.Windows.Forms.GroupBox
        Me.grpLogin = New System.Windows.Forms.GroupBox
        Me.lblGUsername = New System.Windows.Forms.Label
        Me.txtPasswort = New System.Windows.Forms.TextBox
        Me.txtUsername = New System.Windows.Forms.TextBox
        Me.lblGPasswort = New System.Windows.Forms.Label
        Me.grpRapidShare.SuspendLayout()
        Me.grpLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpRapidShare
        '
        Me.grpRapidShare.Controls.Add(Me.grpLogin)
        Me.grpRapidShare.Location = New System.Drawing.Point(12, 12)
        Me.grpRapidShare.Name = "grpRapidShare"
        Me.grpRapidShare.Size = New System.Drawing.Size(349, 281)
        Me.grpRapidShare.TabIndex = 0
        Me.grpRapidShare.TabStop = False
        Me.grpRapidShare.Text = "Uploaded.to Options"
        '
        'grpLogin
        '
        Me.grpLogin.Controls.Add(Me.lblGUsername)
        Me.grpLogin.Controls.Add(Me.txtPasswort)
        Me.grpLogin.Controls.Add(Me.txtUsername)
        Me.grpLogin.Controls.Add(Me.lblGPasswort)
        Me.grpLogin.Location = New System.Drawing.Point(16, 19)
        Me.grpLogin.Name = "grpLogin"
        Me.grpLogin.Size = New System.Drawing.Size(314, 78)
        Me.grpLogin.TabIndex = 0
        Me.grpLogin.TabStop = False
        Me.grpLogin.Text = "Login"
        '
        'lblGUsername
        '
        Me.lblGUsername.AutoSize = True
        Me.lblGUsername.Location = New System.Drawing.Point(24, 25)
        Me.lblGUsername.Name = "lblGUsername"
        Me.lblGUsername.Size = New System.Drawing.Size(81, 13)
        Me.lblGUsername.TabIndex = 4
        Me.lblGUsername.Text = "Kundennummer"
        '
        'txtPasswort
        '
        Me.txtPasswort.Location = New System.Drawing.Point(164, 41)
        Me.txtPasswort.Name = "txtPasswort"
        Me.txtPasswort.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswort.Size = New System.Drawing.Size(126, 20)
        Me.txtPasswort.TabIndex = 7
        '
        'txtUsername
        '
        Me.txtUsername.Location = New System.Drawing.Point(27, 42)
        Me.txtUsername.Name = "txtUsername"
        Me.txtUsername.Size = New System.Drawing.Size(126, 20)
        Me.txtUsername.TabIndex = 6
        '
        'lblGPasswort
        '
        Me.lblGPasswort.AutoSize = True
        Me.lblGPasswort.Location = New System.Drawing.Point(161, 25)
        Me.lblGPasswort.Name = "lblGPasswort"
        Me.lblGPasswort.Size = New System.Drawing.Size(50, 13)
        Me.lblGPasswort.TabIndex = 5
        Me.lblGPasswort.Text = "Passwort"
        '
        'Settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(369, 317)
        Me.Controls.Add(Me.grpRapidShare)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "Settings"
        Me.Text = "Settings"
        Me.grpRapidShare.ResumeLayout(False)
        Me.grpLogin.ResumeLayout(False)
        Me.grpLogin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpRapidShare As System.Windows.Forms.GroupBox
    Friend WithEvents grpLogin As System.Windows.Forms.GroupBox
    Friend WithEvents txtPasswort As System.Windows.Forms.TextBox
    Friend WithEvents txtUsername As System.Windows.Forms.TextBox
    Friend WithEvents lblGPasswort As System.Windows.Forms.Label
    Friend WithEvents lblGUsername As System.Windows.Forms.Label
End Class
