<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettings
    Inherits System.Windows.Forms.UserControl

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbUseProxy = New System.Windows.Forms.CheckBox()
        Me.lbServer = New System.Windows.Forms.Label()
        Me.tbServer = New System.Windows.Forms.TextBox()
        Me.lbPort = New System.Windows.Forms.Label()
        Me.tbPort = New System.Windows.Forms.TextBox()
        Me.lbUser = New System.Windows.Forms.Label()
        Me.tbUser = New System.Windows.Forms.TextBox()
        Me.lbPassword = New System.Windows.Forms.Label()
        Me.tbPassword = New System.Windows.Forms.TextBox()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.btSave = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(292, 168)
        Me.GroupBox1.Tag = "main.toolsmenu.proxyserver"
        Me.GroupBox1.Text = "Proxy settings"
        Me.cbUseProxy.Location = New System.Drawing.Point(9, 19)
        Me.cbUseProxy.Name = "cbUseProxy"
        Me.cbUseProxy.Size = New System.Drawing.Size(270, 17)
        Me.cbUseProxy.Tag = "ProxySettings.UseProxy"
        Me.cbUseProxy.Text = "Use proxy"
        Me.GroupBox1.Controls.Add(Me.cbUseProxy)
        Me.lbServer.Location = New System.Drawing.Point(6, 45)
        Me.lbServer.Name = "lbServer"
        Me.lbServer.Size = New System.Drawing.Size(90, 13)
        Me.lbServer.Tag = "ProxySettings.Server"
        Me.lbServer.Text = "Server:"
        Me.GroupBox1.Controls.Add(Me.lbServer)
        Me.tbServer.Location = New System.Drawing.Point(100, 42)
        Me.tbServer.Name = "tbServer"
        Me.tbServer.Size = New System.Drawing.Size(180, 20)
        Me.GroupBox1.Controls.Add(Me.tbServer)
        Me.lbPort.Location = New System.Drawing.Point(6, 71)
        Me.lbPort.Name = "lbPort"
        Me.lbPort.Size = New System.Drawing.Size(90, 13)
        Me.lbPort.Tag = "ProxySettings.Port"
        Me.lbPort.Text = "Port:"
        Me.GroupBox1.Controls.Add(Me.lbPort)
        Me.tbPort.Location = New System.Drawing.Point(100, 68)
        Me.tbPort.Name = "tbPort"
        Me.tbPort.Size = New System.Drawing.Size(60, 20)
        Me.GroupBox1.Controls.Add(Me.tbPort)
        Me.lbUser.Location = New System.Drawing.Point(6, 97)
        Me.lbUser.Name = "lbUser"
        Me.lbUser.Size = New System.Drawing.Size(90, 13)
        Me.lbUser.Tag = "ProxySettings.User"
        Me.lbUser.Text = "User:"
        Me.GroupBox1.Controls.Add(Me.lbUser)
        Me.tbUser.Location = New System.Drawing.Point(100, 94)
        Me.tbUser.Name = "tbUser"
        Me.tbUser.Size = New System.Drawing.Size(180, 20)
        Me.GroupBox1.Controls.Add(Me.tbUser)
        Me.lbPassword.Location = New System.Drawing.Point(6, 123)
        Me.lbPassword.Name = "lbPassword"
        Me.lbPassword.Size = New System.Drawing.Size(90, 13)
        Me.lbPassword.Tag = "ProxySettings.Password"
        Me.lbPassword.Text = "Password:"
        Me.GroupBox1.Controls.Add(Me.lbPassword)
        Me.tbPassword.Location = New System.Drawing.Point(100, 120)
        Me.tbPassword.Name = "tbPassword"
        Me.tbPassword.Size = New System.Drawing.Size(180, 20)
        Me.tbPassword.UseSystemPasswordChar = True
        Me.GroupBox1.Controls.Add(Me.tbPassword)
        Me.btCancel.Location = New System.Drawing.Point(6, 144)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(95, 20)
        Me.btCancel.Tag = "SearchCoordinates.Cancel"
        Me.btCancel.Text = "Cancel"
        Me.GroupBox1.Controls.Add(Me.btCancel)
        Me.btSave.Location = New System.Drawing.Point(185, 144)
        Me.btSave.Name = "btSave"
        Me.btSave.Size = New System.Drawing.Size(95, 20)
        Me.btSave.Tag = "Asistant.Save"
        Me.btSave.Text = "Save"
        Me.GroupBox1.Controls.Add(Me.btSave)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "ProxySettings"
        Me.Size = New System.Drawing.Size(304, 177)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents cbUseProxy As CheckBox
    Friend WithEvents lbServer As Label
    Friend WithEvents tbServer As TextBox
    Friend WithEvents lbPort As Label
    Friend WithEvents tbPort As TextBox
    Friend WithEvents lbUser As Label
    Friend WithEvents tbUser As TextBox
    Friend WithEvents lbPassword As Label
    Friend WithEvents tbPassword As TextBox
    Friend WithEvents btCancel As Button
    Friend WithEvents btSave As Button
End Class
