Imports CSTransform
Imports PerfilesTerreno

' Needs the local elevation service (stubs/services/start.sh).
Public Class PerfilesTests
    Const ServiceURL As String = "http://127.0.0.1:8480/cgi-bin/profile"
    ReadOnly Lang As New Internationalization.Language("en")

    ''' <summary>
    ''' The values come in x, y pairs, and each pair becomes an EPSG:25830 point.
    ''' </summary>
    Private Function Profile(URL As String, ParamArray xy As Double()) As frmPerfil
        Dim points As New List(Of CSPoint)
        For i As Integer = 0 To xy.Length - 1 Step 2
            points.Add(New CSPoint(xy(i), xy(i + 1), "EPSG:25830"))
        Next
        Dim result As frmPerfil = Nothing
        Dim client As New Perfiles(URL)
        ' The form is caught from ProfileFinished; if that event has not been raised by the time
        ' GetPerfil returns, Nothing is returned.
        AddHandler client.ProfileFinished, Sub(frm) result = frm
        client.GetPerfil(Lang, points)
        Return result
    End Function

    <Fact>
    Public Sub Three_Points_Give_The_Service_Heights()
        ' The first leg runs 30000 east and 30000 north, so its length is sqrt(30000² + 30000²) ≈
        ' 42426.41; the second runs 2500 west, which gives 44926.41 at the end.
        Dim perfil As List(Of OxyPlot.DataPoint) = Profile(ServiceURL, 500000, 4700000, 530000, 4730000, 527500, 4730000).Perfil
        Assert.Equal(100, perfil.First.Y)
        Assert.Contains(perfil, Function(p) Math.Abs(p.X - 42426.41) < 0.01 AndAlso p.Y = 1000)
        Assert.Equal(44926.41, perfil.Last.X, 2)
        Assert.Equal(958.5, perfil.Last.Y)
    End Sub

    <Fact>
    Public Sub Heights_At_Or_Below_Minus_9000_Are_Left_Out()
        Dim file As String = IO.Path.GetTempFileName()
        ' The file URL serves a fixed JSON answer, with heights 5, -9000 and 7 at distances 0, 1
        ' and 2.
        IO.File.WriteAllText(file, "{""elevationProfile"":[{""distance"":0,""height"":5},{""distance"":1,""height"":-9000},{""distance"":2,""height"":7}]}")
        Dim perfil As List(Of OxyPlot.DataPoint) = Profile(New Uri(file).AbsoluteUri, 1, 1, 2, 2).Perfil
        ' The -9000 point at distance 1 is dropped, leaving distances 0 and 2.
        Assert.Equal({0.0, 2.0}, perfil.Select(Function(p) p.X))
    End Sub

    <Fact>
    Public Sub Points_Outside_Give_The_Service_Warning()
        ' This is the same warning text as in the LIDAR test, here carried by an
        ' InvalidCastException.
        Dim ex = Assert.Throws(Of InvalidCastException)(Sub() Profile(ServiceURL, 400000, 4700000, 410000, 4700000))
        Assert.Equal("Points outside the elevation data", ex.Message)
    End Sub

    <Fact>
    Public Sub One_Point_Gives_The_Not_Enough_Points_Message()
        ' A single point is refused with this message.
        Dim ex = Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Profile(ServiceURL, 530000, 4730000))
        Assert.Equal("At least two points are needed.", ex.Message)
    End Sub
End Class
