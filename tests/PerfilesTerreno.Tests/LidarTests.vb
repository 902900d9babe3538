Imports CSTransform

' The LIDAR height request (GIrudia's LIDARControl) against the local elevation service.
Public Class LidarTests
    ''' <summary>
    ''' This is the loopback address of the local elevation service, and both tests need it running.
    ''' </summary>
    Const ServiceURL As String = "http://127.0.0.1:8480/cgi-bin/profile"

    <Fact>
    Public Sub A_Point_Gives_The_Grid_Height()
        ' At easting 527500, northing 4730000 the height is 958.5, the same value the profile test
        ' expects at its last point.
        Assert.Equal(958.5, G_Irudia.LIDARControl.GetHeight(ServiceURL, New CSPoint(527500, 4730000, "EPSG:25830")))
    End Sub

    <Fact>
    Public Sub A_Point_Outside_Gives_The_Service_Warning()
        ' A point with no data gives an InvalidOperationException carrying the service's own text.
        Dim ex = Assert.Throws(Of InvalidOperationException)(Sub() G_Irudia.LIDARControl.GetHeight(ServiceURL, New CSPoint(400000, 4700000, "EPSG:25830")))
        Assert.Equal("Points outside the elevation data", ex.Message)
    End Sub
End Class
