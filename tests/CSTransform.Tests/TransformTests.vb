Imports CSTransform

Public Class TransformTests
    <Fact>
    Public Sub Transforms_25830_To_4326_And_Back()
        ' The test expects this EPSG:25830 point at -3.7038, 40.4168 to four decimal places.
        ' Transforming it back must round to the starting coordinates at one decimal place.
        Dim utm As New CSPoint(440290.458, 4474257.382, "EPSG:25830")
        Dim geo As CSPoint = utm.TransformToCS("EPSG:4326")
        Assert.Equal(-3.7038, geo.X, 4)
        Assert.Equal(40.4168, geo.Y, 4)
        Assert.Equal(4326, CInt(geo.SRID))
        Dim back As CSPoint = geo.TransformToCS("EPSG:25830")
        Assert.Equal(utm.X, back.X, 1)
        Assert.Equal(utm.Y, back.Y, 1)
    End Sub

    <Fact>
    Public Sub Target_Without_Colon_Returns_The_Same_Point()
        Dim p As New CSPoint(1, 2, "EPSG:25830")
        ' A target without a colon must return the very same instance, not a new point.
        Assert.Same(p, p.TransformToCS("4326"))
    End Sub
End Class
