''' <summary>
''' The one map of a TMS or OSM service, made from the service itself: its name, id 1 and the
''' Web Mercator SRS of such tiles. Locked, as TMSMaps can neither save nor delete it.
''' </summary>
Public Class TMS
    Implements IMap

    Public Property id As Integer = 1 Implements IMap.id
    Public Property Name As String Implements IMap.Name
    Public Property Locked As Boolean = True Implements IMap.Locked
    Public Property SRS As String = "EPSG:3857" Implements IMap.SRS

    Public Sub New(Service As Service)
        Name = Service.Name
    End Sub
End Class
