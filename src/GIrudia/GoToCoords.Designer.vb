<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoToCoords
    Inherits System.Windows.Forms.UserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbSRS = New System.Windows.Forms.ComboBox()
        Me.lbSRS = New System.Windows.Forms.Label()
        Me.btOK = New System.Windows.Forms.Button()
        Me.tbY = New System.Windows.Forms.TextBox()
        Me.lbY = New System.Windows.Forms.Label()
        Me.tbX = New System.Windows.Forms.TextBox()
        Me.lbX = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cbSRS
        '
        Me.cbSRS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSRS.FormattingEnabled = True
        Me.cbSRS.Location = New System.Drawing.Point(79, 19)
        Me.cbSRS.Name = "cbSRS"
        Me.cbSRS.Size = New System.Drawing.Size(125, 21)
        Me.cbSRS.TabIndex = 15
        '
        'lbSRS
        '
        Me.lbSRS.AutoSize = True
        Me.lbSRS.BackColor = System.Drawing.SystemColors.Window
        Me.lbSRS.Location = New System.Drawing.Point(3, 22)
        Me.lbSRS.Name = "lbSRS"
        Me.lbSRS.Size = New System.Drawing.Size(32, 13)
        Me.lbSRS.TabIndex = 14
        Me.lbSRS.Tag = "SearchCoordinates.SRS"
        Me.lbSRS.Text = "SRS:"
        '
        'btOK
        '
        Me.btOK.Location = New System.Drawing.Point(109, 98)
        Me.btOK.Name = "btOK"
        Me.btOK.Size = New System.Drawing.Size(95, 20)
        Me.btOK.TabIndex = 13
        Me.btOK.Tag = "SearchCoordinates.Search"
        Me.btOK.Text = "Go"
        Me.btOK.UseVisualStyleBackColor = True
        '
        'tbY
        '
        Me.tbY.Location = New System.Drawing.Point(79, 72)
        Me.tbY.Name = "tbY"
        Me.tbY.Size = New System.Drawing.Size(125, 20)
        Me.tbY.TabIndex = 11
        '
        'lbY
        '
        Me.lbY.AutoSize = True
        Me.lbY.BackColor = System.Drawing.SystemColors.Window
        Me.lbY.Location = New System.Drawing.Point(3, 75)
        Me.lbY.Name = "lbY"
        Me.lbY.Size = New System.Drawing.Size(17, 13)
        Me.lbY.TabIndex = 10
        Me.lbY.Tag = "SearchCoordinates.Y"
        Me.lbY.Text = "Y:"
        '
        'tbX
        '
        Me.tbX.Location = New System.Drawing.Point(79, 46)
        Me.tbX.Name = "tbX"
        Me.tbX.Size = New System.Drawing.Size(125, 20)
        Me.tbX.TabIndex = 9
        '
        'lbX
        '
        Me.lbX.AutoSize = True
        Me.lbX.BackColor = System.Drawing.SystemColors.Window
        Me.lbX.Location = New System.Drawing.Point(3, 49)
        Me.lbX.Name = "lbX"
        Me.lbX.Size = New System.Drawing.Size(17, 13)
        Me.lbX.TabIndex = 8
        Me.lbX.Tag = "SearchCoordinates.X"
        Me.lbX.Text = "X:"
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Window
        Me.GroupBox1.Controls.Add(Me.btCancel)
        Me.GroupBox1.Controls.Add(Me.lbSRS)
        Me.GroupBox1.Controls.Add(Me.cbSRS)
        Me.GroupBox1.Controls.Add(Me.lbX)
        Me.GroupBox1.Controls.Add(Me.tbX)
        Me.GroupBox1.Controls.Add(Me.btOK)
        Me.GroupBox1.Controls.Add(Me.lbY)
        Me.GroupBox1.Controls.Add(Me.tbY)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(210, 124)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "SearchCoordinates"
        Me.GroupBox1.Text = "Search Coordinates"
        '
        'btCancel
        '
        Me.btCancel.Location = New System.Drawing.Point(6, 98)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(95, 20)
        Me.btCancel.TabIndex = 16
        Me.btCancel.Tag = "SearchCoordinates.Cancel"
        Me.btCancel.Text = "Cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'SerchCoords
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.GroupBox1)
        Me.MaximumSize = New System.Drawing.Size(220, 130)
        Me.MinimumSize = New System.Drawing.Size(220, 130)
        Me.Name = "SerchCoords"
        Me.Size = New System.Drawing.Size(220, 130)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cbSRS As ComboBox
    Friend WithEvents lbSRS As Label
    Friend WithEvents btOK As Button
    Friend WithEvents tbY As TextBox
    Friend WithEvents lbY As Label
    Friend WithEvents tbX As TextBox
    Friend WithEvents lbX As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents btCancel As Button
End Class
