''' <summary>
''' Models a grid of fixed-size pixel tiles that covers the rectangle between TopLeftPoint and
''' BottomRightPoint at scale denominator eScale, and finds the tiles that a map extent touches.
''' Calculate must run first, because it turns the scale, the tile pixel size and the units of the
''' EPSG code into the ground span of one tile and the matrix's column and row counts, which all
''' later methods read. getTilesForMap turns an extent into column and row ranges. For each
''' candidate tile, getTileCoordinates checks it against the matrix bounds and gives its corners.
''' Rows count downward from the top edge.
''' </summary>
Public Class TileMatrix
    ''' <summary>
    ''' This is 0.28 mm per rendered pixel, in metres, the standard pixel size that WMTS uses for
    ''' scale denominators.
    ''' </summary>
    Const TamanioPixel As Double = 0.00028
    Private tileSpanX, tileSpanY As Double
    Public eScale As Long = 0
    Public TopLeftPointX As Double = 0
    Public TopLeftPointY As Double = 0
    Public BottomRightPointX As Double = 0
    Public BottomRightPointY As Double = 0
    Public TileWidth As Integer = 256
    Public TileHeight As Integer = 256
    ''' <summary>
    ''' These stay at -1 until Calculate runs, so every tile fails the bounds check in
    ''' getTileCoordinates before then.
    ''' </summary>
    Public MatrixWidth As Integer = -1
    Public MatrixHeight As Integer = -1
    ''' <summary>
    ''' The value is stored as an Integer, and the EPSG property converts it to and from a string.
    ''' </summary>
    Private pEPSG As Integer = 23030

    Private Function metersPerUnit(ByVal UnitName As String)
        Select Case UnitName.ToLower()
            Case "metre", "meter"
                Return 1
            Case "foot"
                Return 0.3048
            Case "ussurveyfoot"
                Return 0.304800609601219
            Case "nauticalmile"
                Return 1852
            Case "clarkesfoot"
                Return 0.3047972654
            Case Else
                Return 1
        End Select
    End Function

    Public Property EPSG() As String
        Get
            Return pEPSG
        End Get
        Set(ByVal value As String)
            pEPSG = value
        End Set
    End Property

    Private Function metersPerUnitX() As Double
        Return metersPerUnitY()
    End Function

    Private Function metersPerUnitY() As Double
        ' Only these two codes are treated as metre-based, and any other code is assumed to be in
        ' degrees.
        If EPSG.EndsWith("23030") Or EPSG.EndsWith("25830") Then
            Return metersPerUnit("meter")
        Else
            ' For example, with top 41 and bottom 40, the distance along the meridian is 1° ×
            ' 111302 = 111302 m, and dividing by a span of 1 gives 111302 m per degree.
            Dim dist As Double = distancia2(TopLeftPointX, TopLeftPointY, TopLeftPointX, BottomRightPointY)
            Return dist / Math.Abs(BottomRightPointY - TopLeftPointY)
        End If

    End Function

    Private Function distancia2(ByVal lon1 As Double, ByVal lat1 As Double, ByVal lon2 As Double, ByVal lat2 As Double) As Double
        Dim gradosARad As Double = 0.01745329
        Dim radAGrados As Double = 57.29577951

        Dim theta As Double = lon1 - lon2

        ' The spherical law of cosines gives the central angle, which is then scaled at 111.302 km
        ' per degree of arc.
        Dim cosAngulo As Double = Math.Sin(lat1 * gradosARad) * Math.Sin(lat2 * gradosARad) + Math.Cos(lat1 * gradosARad) * Math.Cos(lat2 * gradosARad) * Math.Cos(theta * gradosARad)
        Dim angulo As Double = Math.Acos(cosAngulo) * radAGrados
        Return angulo * 111.302 * 1000
    End Function

    ''' <summary>
    ''' For example, scale 10000 with 256 px tiles in metres gives a span of 256 × 10000 × 0.00028 =
    ''' 716.8 units per tile.
    ''' </summary>
    Public Sub Calculate()
        'Calculos para el tamanio del tile en funcion del tamanio del pixel en mapserver
        tileSpanX = TileWidth * ((eScale * TamanioPixel) / metersPerUnitX())
        tileSpanY = TileHeight * ((eScale * TamanioPixel) / metersPerUnitY())

        'Calculos para el numero maximo de tiles
        Dim nc As Double = (BottomRightPointX - TopLeftPointX) / tileSpanX
        Dim nf As Double = (TopLeftPointY - BottomRightPointY) / tileSpanY

        ' Fix equals Round when the fraction is below one half, so one is added to cover the
        ' partial tile; otherwise the later assignment to Integer rounds up. So 3.2 gives 4, 3.7
        ' gives 4, and exactly 3 also gives 4.
        If Fix(nc) = Math.Round(nc) Then
            nc = Fix(nc) + 1
        End If
        If Fix(nf) = Math.Round(nf) Then
            nf = Fix(nf) + 1
        End If

        MatrixWidth = nc
        MatrixHeight = nf

    End Sub

    Public Function getTilesForMap(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) As Tile()
        Dim filas, columnas As Long
        Dim UnTile As Tile
        Dim TileXMin, TileYMin, TileXMax, TileYMax As Double
        Dim ColIniTile, ColFinTile, RowIniTile, RowFinTile As Double
        Dim Archivos As New Collection
        Dim arrArchivos() As Tile

        'Calculo los tiles extremos
        ColIniTile = (XMin - TopLeftPointX) / tileSpanX
        ColFinTile = (XMax - TopLeftPointX) / tileSpanX
        ' Fix truncates toward zero, so an extent slightly left of the origin still maps to column
        ' 0. With origin 0 and span 716.8, XMin 1000 gives 1.39, which becomes column 1.
        ColIniTile = Fix(ColIniTile)
        ColFinTile = Fix(ColFinTile)
        'Calculo los tiles extremos
        RowIniTile = (TopLeftPointY - YMax) / tileSpanY
        ' Rows grow downward, so YMax gives the first row and YMin gives the last.
        RowFinTile = (TopLeftPointY - YMin) / tileSpanY
        RowIniTile = Fix(RowIniTile)
        RowFinTile = Fix(RowFinTile)

        For columnas = ColIniTile To ColFinTile

            For filas = RowIniTile To RowFinTile

                UnTile = New Tile

                With UnTile
                    .TileCol = columnas
                    .TileRow = filas
                    .TileHeight = TileHeight
                    .TileWidth = TileWidth
                    .TileScale = eScale
                    ' A tile outside the matrix has no coordinates and is left out.
                    If getTileCoordinates(.TileCol, .TileRow, TileXMin, TileYMin, TileXMax, TileYMax) <> "" Then Continue For
                    .XMin = TileXMin
                    .YMin = TileYMin
                    .XMax = TileXMax
                    .YMax = TileYMax
                End With
                Archivos.Add(UnTile)
            Next
        Next

        ' The Collection is 1-based. When no tile fell inside the matrix, the bounds 0 To -1 give
        ' an empty array.
        ReDim arrArchivos(0 To Archivos.Count - 1)
        For columnas = 0 To Archivos.Count - 1
            arrArchivos(columnas) = Archivos.Item(columnas + 1)
        Next
        Archivos = Nothing
        UnTile = Nothing
        Return arrArchivos
    End Function

    Private Function getTileCoordinates(ByVal TileCol As Integer, ByVal TileRow As Integer, ByRef XMin As Double, ByRef YMin As Double, ByRef XMax As Double, ByRef YMax As Double) As String
        ' On failure the ByRef outputs are left unchanged and "E1" is returned, so callers test
        ' for the empty string.
        If TileCol >= 0 And TileCol < MatrixWidth And TileRow >= 0 And TileRow < MatrixHeight Then
            XMin = TopLeftPointX + (TileCol * tileSpanX)
            YMax = TopLeftPointY - (TileRow * tileSpanY)
            XMax = XMin + tileSpanX
            YMin = YMax - tileSpanY
            Return ""
        Else
            Return "E1" 'Bad arguments
        End If
    End Function

End Class
