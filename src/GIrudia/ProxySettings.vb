Imports ConfigLoader

''' <summary>
''' The proxy panel of the palette: edits the proxy settings and saves them with the config.
''' </summary>
Public Class ProxySettings
    Public Event OpEnd()

    Public Sub LoadInfo()
        cbUseProxy.Checked = Config.UseProxy
        tbServer.Text = Config.ProxyServer
        tbPort.Text = Config.ProxyPort
        tbUser.Text = Config.ProxyUser
        tbPassword.Text = Config.ProxyPwd
    End Sub

    Private Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Config.UseProxy = cbUseProxy.Checked
        Config.ProxyServer = tbServer.Text
        Config.ProxyPort = tbPort.Text
        Config.ProxyUser = tbUser.Text
        Config.ProxyPwd = tbPassword.Text
        Config.Save()
        RaiseEvent OpEnd()
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        RaiseEvent OpEnd()
    End Sub
End Class
