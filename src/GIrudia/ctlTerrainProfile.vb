Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports ConfigLoader

''' <summary>
''' A palette panel that collects points picked in the drawing and asks the elevation service for
''' the terrain profile along them. The resulting form is shown as a modeless dialog. InitProfile
''' runs the pick loop and draws each new segment as a temporary vector. CancelProfile clears the
''' shared picking flag, which the loop checks after each pick, and sends Escape to end a pick under
''' way.
''' </summary>
Public Class ctlTerrainProfile
    Public Event ProfileCancelled()

    ''' <summary>
    ''' True while points are being picked. CancelProfile clears it, so the pick loop stops and no
    ''' profile is requested.
    ''' </summary>
    Dim picking As Boolean = False

    Public Sub InitProfile()
        ' A second call while picking returns, so only one loop runs.
        If picking Then Exit Sub
        picking = True
        ' AutoCAD's main window is brought to the front so the picks go to the drawing.
        AppActivate(Core.Application.MainWindow.Text)
        Dim ed As Autodesk.AutoCAD.EditorInput.Editor = Core.Application.DocumentManager.MdiActiveDocument.Editor
        Dim points As New List(Of CSTransform.CSPoint)
        Do
            Dim point As CSTransform.CSPoint = GetPoint.getPoint(Config.Lang.getText4Key("TerrainProfile.SelectPoint"))
            ' An empty answer (0,0) ends the picking.
            If Not picking OrElse (point.X = 0 And point.Y = 0) Then Exit Do
            ' Color 1 segments join consecutive points; they are never added to the database, so a
            ' regen clears them.
            If points.Count > 0 Then ed.DrawVector(New Point3d(points.Last.X, points.Last.Y, 0), New Point3d(point.X, point.Y, 0), 1, False)
            points.Add(point)
        Loop
        ' Cancelled during picking: the points are dropped and no profile is requested.
        If Not picking Then Exit Sub
        picking = False

        Try
            Dim perfil As New PerfilesTerreno.Perfiles(Config.ElevationServiceURL)
            ' The form arrives later through ProfileFinished.
            AddHandler perfil.ProfileFinished, AddressOf ProfileFinished
            perfil.GetPerfil(Config.Lang, points, CStr(Config.ActSRID))
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Config.AppName)
        End Try
    End Sub

    Private Sub ProfileFinished(frm As PerfilesTerreno.frmPerfil)
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(frm)
    End Sub

    Public Sub CancelProfile()
        ' An Escape ends a pick under way.
        If picking Then Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(ChrW(Keys.Escape), False, True, False)
        picking = False
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        CancelProfile()
        RaiseEvent ProfileCancelled()
    End Sub
End Class
