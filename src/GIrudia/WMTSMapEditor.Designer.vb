<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WMTSMapEditor
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.Label13 = New System.Windows.Forms.Label()
        Me.tbMapName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbLayer = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.cbImageFormat = New System.Windows.Forms.ComboBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.cbSRS = New System.Windows.Forms.ComboBox()
        Me.btCancel2 = New System.Windows.Forms.Button()
        Me.btNext2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Tag = "Asistant.Layers.MapName"
        Me.Label13.Text = "Map name:"
        '
        'tbMapName
        '
        Me.tbMapName.Location = New System.Drawing.Point(130, 12)
        Me.tbMapName.Name = "tbMapName"
        Me.tbMapName.Size = New System.Drawing.Size(285, 20)
        Me.tbMapName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Tag = "Editor.Layer"
        Me.Label1.Text = "Layer:"
        '
        'lbLayer
        '
        Me.lbLayer.AutoSize = True
        Me.lbLayer.Location = New System.Drawing.Point(130, 45)
        Me.lbLayer.Name = "lbLayer"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(12, 75)
        Me.Label15.Name = "Label15"
        Me.Label15.Tag = "Asistant.Layers.ImageFormat"
        Me.Label15.Text = "Image format:"
        '
        'cbImageFormat
        '
        Me.cbImageFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbImageFormat.Location = New System.Drawing.Point(130, 72)
        Me.cbImageFormat.Name = "cbImageFormat"
        Me.cbImageFormat.Size = New System.Drawing.Size(285, 21)
        Me.cbImageFormat.TabIndex = 1
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(12, 105)
        Me.Label16.Name = "Label16"
        Me.Label16.Tag = "Asistant.Layers.SRS"
        Me.Label16.Text = "Coordinate System:"
        '
        'cbSRS
        '
        Me.cbSRS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSRS.Location = New System.Drawing.Point(130, 102)
        Me.cbSRS.Name = "cbSRS"
        Me.cbSRS.Size = New System.Drawing.Size(285, 21)
        Me.cbSRS.TabIndex = 2
        '
        'btCancel2
        '
        Me.btCancel2.Location = New System.Drawing.Point(130, 140)
        Me.btCancel2.Name = "btCancel2"
        Me.btCancel2.Size = New System.Drawing.Size(105, 22)
        Me.btCancel2.TabIndex = 4
        Me.btCancel2.Tag = "Asistant.CancelButton"
        Me.btCancel2.Text = "Cancel"
        '
        'btNext2
        '
        Me.btNext2.Location = New System.Drawing.Point(310, 140)
        Me.btNext2.Name = "btNext2"
        Me.btNext2.Size = New System.Drawing.Size(105, 22)
        Me.btNext2.TabIndex = 3
        Me.btNext2.Tag = "Asistant.Save"
        Me.btNext2.Text = "Save"
        '
        'WMTSMapEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 175)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.tbMapName)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbLayer)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.cbImageFormat)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.cbSRS)
        Me.Controls.Add(Me.btCancel2)
        Me.Controls.Add(Me.btNext2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WMTSMapEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WMTSMapEditor"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label13 As Label
    Friend WithEvents tbMapName As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lbLayer As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents cbImageFormat As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents cbSRS As ComboBox
    Friend WithEvents btCancel2 As Button
    Friend WithEvents btNext2 As Button
End Class
