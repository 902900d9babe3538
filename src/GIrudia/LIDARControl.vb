Imports Autodesk.AutoCAD.ApplicationServices
Imports ConfigLoader

''' <summary>
''' Picks a point in the drawing, frames it, and shows its coordinates and its height from the
''' elevation service.
''' </summary>
Public Class LIDARControl
    Public Event SearchCancelled()

    Private Sub btPick_Click(sender As Object, e As EventArgs) Handles btPick.Click
        ' Brings the AutoCAD main window to the front so the pick prompt can be answered in the
        ' drawing.
        AppActivate(Core.Application.MainWindow.Text)
        Dim point As CSTransform.CSPoint = GetPoint.getPoint(Config.Lang.getText4Key("FeatureInfo.SelectPoint"))
        ' GetPoint gives 0,0 for a cancelled pick, so the handler stops before drawing anything or
        ' calling the service.
        If point.X = 0 And point.Y = 0 Then Exit Sub
        ' The frame's half side is a hundredth of the view height, so it shows at any zoom.
        Dim d As Double = CDbl(Core.Application.GetSystemVariable("VIEWSIZE")) / 100
        ' With VIEWSIZE 500, d is 5 and the frame is a 10-unit square centred on the point.
        MarcoLIDAR.DrawGuideLines(point.X - d, point.Y - d, point.X + d, point.Y + d)
        Try
            Dim height As Double = GetHeight(Config.ElevationServiceURL, point)
            lbResult.Text = Config.Lang.getText4Key("SearchCoordinates.X") & " " & point.X.ToString("0.00") & vbCrLf &
                Config.Lang.getText4Key("SearchCoordinates.Y") & " " & point.Y.ToString("0.00") & vbCrLf &
                Config.Lang.getText4Key("LIDAR.Height") & " " & height.ToString("0.00") & " m"
        Catch ex As Exception
            ' Any failure in the request, the parsing or a missing height clears the result and
            ' shows the message.
            lbResult.Text = ""
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Config.AppName)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the elevation-profile service for one point, with PerfilesTerreno's request and JSON
    ''' classes, and returns its height. Without a height the service's warning is thrown.
    ''' </summary>
    Public Shared Function GetHeight(ServiceURL As String, Point As CSTransform.CSPoint) As Double
        ' Coordinates use the invariant culture, so X 440000.5 is always written "440000.5"
        ' whatever the local decimal mark.
        If ServiceURL.IndexOf("?") <= 0 Then ServiceURL += "?"
        Dim URL As String = ServiceURL & "coors=" & Point.X.ToString(Globalization.CultureInfo.InvariantCulture) & "," & Point.Y.ToString(Globalization.CultureInfo.InvariantCulture) & "&srs=" & Point.SRID
        Dim serviceResponse As PerfilesTerreno.Perfil_JSON = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PerfilesTerreno.Perfil_JSON)(New Net.WebClient().DownloadString(URL))
        ' Only the first profile element is read; an empty or missing profile turns the service's
        ' warning into the exception message.
        If serviceResponse.elevationProfile Is Nothing OrElse serviceResponse.elevationProfile.Count = 0 Then Throw New InvalidOperationException(serviceResponse.info.messages.warning)
        Return serviceResponse.elevationProfile(0).height
    End Function

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        ' Closing the panel is left to whatever handles this event.
        RaiseEvent SearchCancelled()
    End Sub
End Class
