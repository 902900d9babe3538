''' <summary>
''' Shows the about dialog: the window title in Config's language, Config's app name, and the
''' version of this assembly; OK closes it.
''' </summary>
Public Class AboutBox
    Private Sub AboutBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = ConfigLoader.Config.Lang.getText4Key("main.helpmenu.about")
        lbTitle.Text = ConfigLoader.Config.AppName
        lbVersion.Text = ConfigLoader.Config.Lang.getText4Key("AboutBox.Version") & " " & Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        Close()
    End Sub
End Class
