''' <summary>
''' The proxy settings of the program's AppConfig; OK saves them.
''' </summary>
Public Class SettingsDialog
    Inherits Form

    Private ReadOnly chkUseProxy As New CheckBox With {.Text = "Use a proxy server"}
    Private ReadOnly txtServer As New TextBox
    ''' <summary>
    ''' Ports can be 0 to 65535. A port of 0, the AppConfig default, shows as 0.
    ''' </summary>
    Private ReadOnly numPort As New NumericUpDown With {.Maximum = 65535}
    Private ReadOnly txtUser As New TextBox
    ''' <summary>
    ''' The password is masked on screen, but the text is the same string that Config holds.
    ''' </summary>
    Private ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True}
    Private ReadOnly txtDomain As New TextBox
    ''' <summary>
    ''' WithEvents is needed for the Handles clause on btnOK_Click. Cancel has no handler, so
    ''' closing with Cancel copies nothing back to Config.
    ''' </summary>
    Private WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        MyBase.New()
        Me.Text = "Settings"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ClientSize = New Size(360, 220)
        chkUseProxy.Location = New Point(8, 8)
        chkUseProxy.Size = New Size(300, 20)
        Me.Controls.Add(chkUseProxy)
        SystemHelper.LayoutDialog(Me, 36, btnOK, btnCancel, "Server", txtServer, "Port", numPort, "User", txtUser, "Password", txtPassword, "Domain", txtDomain)
        ' The controls are filled from the shared TrayApplication.Config once, when the dialog is
        ' built, so they show the values last loaded or saved.
        With TrayApplication.Config
            chkUseProxy.Checked = .UseProxy
            txtServer.Text = .ProxyServer
            ' A port in settings.xml outside 0 to 65535, such as 70000, throws here because of the
            ' control's range.
            numPort.Value = .ProxyPort
            txtUser.Text = .ProxyUser
            txtPassword.Text = .ProxyPassword
            txtDomain.Text = .ProxyDomain
        End With
    End Sub

    ''' <summary>
    ''' Every control is copied into the shared Config before Save writes settings.xml, so the rest
    ''' of the program sees the new proxy at once through Config.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        With TrayApplication.Config
            .UseProxy = chkUseProxy.Checked
            .ProxyServer = txtServer.Text
            .ProxyPort = CInt(numPort.Value)
            .ProxyUser = txtUser.Text
            .ProxyPassword = txtPassword.Text
            .ProxyDomain = txtDomain.Text
            .Save()
        End With
    End Sub

End Class
