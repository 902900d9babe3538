Imports System.Globalization
Imports OgcConnector

Public Class BoundingBoxTests
    <Fact>
    Public Sub Reaspect_Refuses_A_Zero_Or_Unset_Height()
        ' The box runs from (0, 0) to (20, 10), so it is 20 wide and 10 high.
        Dim box As New BoundingBox(0, 0, 20, 10)
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(20, 0))
        ' MinY and MaxY are both 5, so the height is zero; a box built with no arguments counts as
        ' unset and is refused as well.
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(New BoundingBox(0, 5, 20, 5)))
        Assert.Throws(Of ArgumentException)(Sub() box.Reaspect(New BoundingBox()))
        ' Refused calls leave the box unchanged.
        Assert.Equal(20, box.MaxX)
        Assert.Equal(10, box.MaxY)
    End Sub

    <Fact>
    Public Sub Box_String_Reads_Points_Under_A_Comma_Culture()
        Dim culture As CultureInfo = CultureInfo.CurrentCulture
        CultureInfo.CurrentCulture = New CultureInfo("es-ES")
        Try
            ' Under es-ES the comma is the decimal separator, yet here it separates the four
            ' numbers and the dot is read as the decimal point.
            Dim box As New BoundingBox("-3.5,42.25,-1.75,43.5")
            Assert.Equal({-3.5, 42.25, -1.75, 43.5}, {box.MinX, box.MinY, box.MaxX, box.MaxY})
        Finally
            CultureInfo.CurrentCulture = culture
        End Try
    End Sub
End Class
