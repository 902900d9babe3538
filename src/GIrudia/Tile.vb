''' <summary>
''' Plain data holder: callers set the fields directly, and nothing checks that XMin is below XMax
''' or that the sizes are positive.
''' </summary>
Public Class Tile

    ''' <summary>Tile height in pixels</summary>
    Public TileHeight As Integer

    ''' <summary>Tile width in pixels</summary>
    Public TileWidth As Integer

    ''' <summary>Tile pyramid level</summary>
    Public TileScale As Long

    ''' <summary>Column serial number in the grid</summary>
    Public TileCol As Long

    ''' <summary>Row serial number in the grid</summary>
    Public TileRow As Long

    ''' <summary>Minimal coordinate of X coordinates. For more information, see Tile.XMinT</summary>
    Public XMin As Double

    ''' <summary>Maximum coordinate of X coordinates. For more information, see Tile.XMaxT</summary>
    Public XMax As Double

    ''' <summary>Minimal coordinate of Y coordinates. For more information, see Tile.YMinT</summary>
    Public YMin As Double

    ''' <summary>Maximum coordinate of Y coordinates. For more information, see Tile.YMaxT</summary>
    Public YMax As Double

    ''' <summary>If true, the tile has been requested to update it's content</summary>
    Public Requested As Boolean = False

    ''' <summary>String value of ord.XMin, to avoid decimal separator control</summary>
    Public ReadOnly Property XMinT() As String
        Get
            ' The Double becomes text in the current culture, so a comma is its decimal separator
            ' there. For example, 543210.75 comes out as "543210,75" and is returned as
            ' "543210.75".
            Return Replace(XMin, ",", ".")
        End Get
    End Property

    ''' <summary>String value of ord.YMin, to avoid decimal separator control</summary>
    Public ReadOnly Property YMinT() As String
        Get
            ' Same culture conversion as XMinT.
            Return Replace(YMin, ",", ".")
        End Get
    End Property

    ''' <summary>String value of ord.XMax, to avoid decimal separator control</summary>
    Public ReadOnly Property XMaxT() As String
        Get
            ' Same culture conversion as XMinT.
            Return Replace(XMax, ",", ".")
        End Get
    End Property

    ''' <summary>String value of ord.YMax, to avoid decimal separator control</summary>
    Public ReadOnly Property YMaxT() As String
        Get
            ' Same culture conversion as XMinT.
            Return Replace(YMax, ",", ".")
        End Get
    End Property
End Class
