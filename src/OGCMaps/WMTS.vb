''' <summary>
''' A WMTS map: one layer of the service in one tile matrix set (kept as SRS) and image format.
''' </summary>
Public Class WMTS
    Implements IMap

    Private pService As Service
    Private pTileSource As BruTile.ITileSource = Nothing

    Public Property id As Integer Implements IMap.id
    Public Property Name As String Implements IMap.Name
    Public Property Locked As Boolean Implements IMap.Locked
    ''' <summary>
    ''' The tile matrix set's identifier, saved as &lt;TileMatrix&gt;.
    ''' </summary>
    Public Property SRS As String Implements IMap.SRS
    Public Property LayerName As String
    ''' <summary>
    ''' The number saved as &lt;WMTS&gt; in the maps file.
    ''' </summary>
    Public Property WMTSNumber As Integer
    Public Property ImageFormat As String

    Public Sub New(Name As String, Service As Service, LayerName As String, ImageFormat As String, SRS As String)
        Me.Name = Name
        pService = Service
        Me.LayerName = LayerName
        Me.ImageFormat = ImageFormat
        Me.SRS = SRS
    End Sub

    ''' <summary>
    ''' The tile source of this layer, tile matrix set and format, read from the service's
    ''' capabilities on first use (layer name in any letter case, the others exactly). Nothing
    ''' when the capabilities offer no such source.
    ''' </summary>
    Public ReadOnly Property tileSource As BruTile.ITileSource
        Get
            If IsNothing(pTileSource) Then
                For Each Source As BruTile.ITileSource In New OGCConnections.WMTSServiceInfo(pService.URL, Nothing).TileSources
                    If Source.Name.Equals(LayerName, StringComparison.InvariantCultureIgnoreCase) AndAlso Source.Schema.Name = SRS AndAlso Source.Schema.Format = ImageFormat Then
                        pTileSource = Source
                        Exit For
                    End If
                Next
            End If
            Return pTileSource
        End Get
    End Property
End Class
