<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LIDARControl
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
        Me.btPick = New System.Windows.Forms.Button()
        Me.lbResult = New System.Windows.Forms.Label()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btPick)
        Me.GroupBox1.Controls.Add(Me.lbResult)
        Me.GroupBox1.Controls.Add(Me.btCancel)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(290, 130)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "main.toolsmenu.LIDAR"
        Me.GroupBox1.Text = "Get LIDAR height"
        '
        'btPick
        '
        Me.btPick.Location = New System.Drawing.Point(6, 19)
        Me.btPick.Name = "btPick"
        Me.btPick.Size = New System.Drawing.Size(95, 20)
        Me.btPick.TabIndex = 0
        Me.btPick.Tag = "LIDAR.Pick"
        Me.btPick.Text = "Pick point"
        Me.btPick.UseVisualStyleBackColor = True
        '
        'lbResult
        '
        Me.lbResult.Location = New System.Drawing.Point(6, 45)
        Me.lbResult.Name = "lbResult"
        Me.lbResult.Size = New System.Drawing.Size(278, 50)
        Me.lbResult.TabIndex = 1
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(189, 102)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(95, 20)
        Me.btCancel.TabIndex = 2
        Me.btCancel.Tag = "SearchCoordinates.Cancel"
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'LIDARControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "LIDARControl"
        Me.Size = New System.Drawing.Size(300, 170)
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btPick As System.Windows.Forms.Button
    Friend WithEvents lbResult As System.Windows.Forms.Label
    Friend WithEvents btCancel As System.Windows.Forms.Button
End Class
