Imports OgcConnector

Public Class BoundingBoxTests
    <Fact>
    Public Sub Reaspect_Refuses_A_Zero_Or_Unset_Height()
        Dim box As New BoundingBox(0, 0, 20, 10)
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(20, 0))
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(New BoundingBox(0, 5, 20, 5)))
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(New BoundingBox()))
        Assert.Equal(20, box.MaxX)
        Assert.Equal(10, box.MaxY)
    End Sub
End Class
