Imports System.Net
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports ConfigLoader

''' <summary>
''' The background of one drawing: the active map's images for the current view, downloaded by
''' GetterClass and inserted as raster images, and their removal.
''' </summary>
Public Class MapGettingFunctions
    Implements IDisposable

    ''' <summary>
    ''' Layout, view width and box of the last request; the auto-request handlers compare the view
    ''' with them.
    ''' </summary>
    Public oldSpace As String = ""
    Public oldSize As Double = 0
    Public oldBox As String = ""

    Private Doc As Document
    Private lbUpdating As Label
    Private context As SynchronizationContext
    ''' <summary>
    ''' Files being downloaded, each with the number of the last request that wants it. A file
    ''' that arrives for an older request (or after RemoveBG) is kept but not inserted.
    ''' </summary>
    Private Downloads As New Dictionary(Of String, Integer)
    Private RequestNumber As Integer = 0
    ''' <summary>
    ''' Half the width of the EPSG:3857 world: the TMS tile grid spans -this to +this both ways.
    ''' </summary>
    Private Const MercatorHalf As Double = 20037508.342789244

    Public Sub New(Doc As Document, lbUpdating As Label, context As SynchronizationContext)
        Me.Doc = Doc
        Me.lbUpdating = lbUpdating
        Me.context = context
    End Sub

    ''' <summary>
    ''' Replaces the background with the active map's images for the view. An auto-request for the
    ''' view of the last request does nothing.
    ''' </summary>
    Public Sub GetBG(AutoRequest As Boolean)
        Dim Ext As New ExtensionPeticion(Config.getServiceBox, Config.ActSRID)
        If AutoRequest AndAlso oldSize = Ext.ViewSize AndAlso oldBox = Ext.Box.toString("; ") Then Exit Sub
        oldSize = Ext.ViewSize
        oldBox = Ext.Box.toString("; ")
        RemoveBG()
        ' Scale -1: the view is outside the service's box.
        If Ext.Escala = -1 Then Exit Sub

        Dim Srv As OGCMaps.Service = Config.Services.ItemById(Config.ActServiceID)
        Dim Box As OGCConnections.BoundingBox = Ext.Box
        ' Map units per pixel of the view.
        Dim Resolution As Double = (Box.XMax - Box.XMin) / Ext.Largura
        Select Case Srv.Type
            Case OGCMaps.MapType.WMS
                Dim Map As OGCMaps.WMS = Config.ActMap
                Dim Ext4Format As String = "." & Map.ImageFormat.Substring(Map.ImageFormat.IndexOf("/") + 1).Split(";")(0)
                If Map.MapMode = OGCMaps.MapMode.FullMap Then
                    Fetch(GetMapURL(Srv, Map, Box.XMin, Box.YMin, Box.XMax, Box.YMax, Ext.Largura, Ext.Altura), Config.TempPath & Guid.NewGuid.ToString & Ext4Format, Map.Transparent, Box.XMin, Box.YMin, Box.XMax, Box.YMax)
                Else
                    ' The tile grid starts at the top left corner of the service's box.
                    Dim SrvBox As OGCConnections.BoundingBox = Config.getServiceBox
                    Dim Matrix As New TileMatrix With {.eScale = Ext.Escala, .EPSG = Config.ActSRID, .TopLeftPointX = SrvBox.XMin, .TopLeftPointY = SrvBox.YMax, .BottomRightPointX = SrvBox.XMax, .BottomRightPointY = SrvBox.YMin}
                    Matrix.Calculate()
                    For Each T As Tile In Matrix.getTilesForMap(Box.XMin, Box.YMin, Box.XMax, Box.YMax)
                        Fetch(GetMapURL(Srv, Map, T.XMin, T.YMin, T.XMax, T.YMax, T.TileWidth, T.TileHeight), MapCachePath() & T.TileScale & "_" & T.TileCol & "_" & T.TileRow & Ext4Format, Map.Transparent, T.XMin, T.YMin, T.XMax, T.YMax)
                    Next
                End If
            Case OGCMaps.MapType.WMTS
                Dim Source As BruTile.ITileSource = CType(Config.ActMap, OGCMaps.WMTS).tileSource
                Dim Level As Integer = WMTSLevel(Source.Schema, Resolution)
                Dim M As BruTile.Resolution = Source.Schema.Resolutions(Level)
                Dim SpanX As Double = M.TileWidth * M.UnitsPerPixel
                Dim SpanY As Double = M.TileHeight * M.UnitsPerPixel
                For Col As Long = Math.Max(0, Math.Floor((Box.XMin - M.Left) / SpanX)) To Math.Min(M.MatrixWidth - 1, Math.Floor((Box.XMax - M.Left) / SpanX))
                    For Row As Long = Math.Max(0, Math.Floor((M.Top - Box.YMax) / SpanY)) To Math.Min(M.MatrixHeight - 1, Math.Floor((M.Top - Box.YMin) / SpanY))
                        Fetch(CType(Source, BruTile.Web.HttpTileSource).GetUri(New BruTile.TileInfo With {.Index = New BruTile.TileIndex(Col, Row, Level)}).AbsoluteUri, MapCachePath() & Level & "_" & Col & "_" & Row & "." & Source.Schema.Format.Substring(Source.Schema.Format.IndexOf("/") + 1), Source.Schema.Format.EndsWith("png"), M.Left + Col * SpanX, M.Top - (Row + 1) * SpanY, M.Left + (Col + 1) * SpanX, M.Top - Row * SpanY)
                    Next
                Next
            Case Else
                ' TMS/OSM: 256 px web-mercator tiles, zoom level by the view's resolution, rows
                ' counted from the bottom.
                Dim Z As Integer = Math.Max(0, Math.Round(Math.Log(2 * MercatorHalf / 256 / Resolution, 2)))
                Dim Span As Double = 2 * MercatorHalf / 2 ^ Z
                For X As Long = Math.Max(0, Math.Floor((Box.XMin + MercatorHalf) / Span)) To Math.Min(2 ^ Z - 1, Math.Floor((Box.XMax + MercatorHalf) / Span))
                    For Y As Long = Math.Max(0, Math.Floor((Box.YMin + MercatorHalf) / Span)) To Math.Min(2 ^ Z - 1, Math.Floor((Box.YMax + MercatorHalf) / Span))
                        Fetch(Srv.URL & Z & "/" & X & "/" & Y & ".png", MapCachePath() & Z & "_" & X & "_" & Y & ".png", True, X * Span - MercatorHalf, Y * Span - MercatorHalf, (X + 1) * Span - MercatorHalf, (Y + 1) * Span - MercatorHalf)
                    Next
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Erases the images of this plug-in from the drawing; downloads still running insert nothing.
    ''' </summary>
    Public Sub RemoveBG()
        RequestNumber += 1
        RasterManager.EraseRaster(Doc)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveBG()
    End Sub

    ''' <summary>
    ''' The GetMap address of the map's layers for the box in the map's SRS; the version of the
    ''' service sets SRS or CRS and the axis order.
    ''' </summary>
    Public Shared Function GetMapURL(Srv As OGCMaps.Service, Map As OGCMaps.WMS, XMin As Double, YMin As Double, XMax As Double, YMax As Double, Width As Integer, Height As Integer) As String
        Dim Request As New OgcConnector.OgcMapRequest(Width, Height, New OgcConnector.BoundingBox(XMin, YMin, XMax, YMax, Map.SRS), Map.ImageFormat)
        Request.Version = Srv.Version
        Request.Transparent = Map.Transparent
        For i As Integer = 1 To Map.Layers.Count
            Request.AddLayer(Map.Layers.Item(i).Name, Map.Layers.Item(i).StyleName)
        Next
        If Srv.URL.IndexOf("?") < 0 Then Return Srv.URL & "?" & Request.ToUrlEncodedString
        If Srv.URL.EndsWith("?") Or Srv.URL.EndsWith("&") Then Return Srv.URL & Request.ToUrlEncodedString
        Return Srv.URL & "&" & Request.ToUrlEncodedString
    End Function

    ''' <summary>
    ''' The level (key of Schema.Resolutions) whose resolution is nearest the view's, by ratio.
    ''' </summary>
    Public Shared Function WMTSLevel(Schema As BruTile.ITileSchema, Resolution As Double) As Integer
        Dim Level As Integer = 0
        For i As Integer = 1 To Schema.Resolutions.Count - 1
            If Math.Abs(Math.Log(Schema.Resolutions(i).UnitsPerPixel / Resolution)) < Math.Abs(Math.Log(Schema.Resolutions(Level).UnitsPerPixel / Resolution)) Then Level = i
        Next
        Return Level
    End Function

    Private Function MapCachePath() As String
        Dim Folder As String = Config.TempPath & Config.ActServiceID & "_" & Config.ActMapID & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Inserts the file at the corners, downloading it first when it isn't there yet.
    ''' </summary>
    Private Sub Fetch(URL As String, SaveFile As String, Transparent As Boolean, XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        Dim DownLeft As New Point3d(XMin, YMin, 0)
        Dim UpRight As New Point3d(XMax, YMax, 0)
        If Downloads.ContainsKey(SaveFile) Then
            Downloads(SaveFile) = RequestNumber
        ElseIf IO.File.Exists(SaveFile) Then
            RasterManager.InsertRaster(SaveFile, Transparent, DownLeft, UpRight, Doc)
        Else
            Downloads.Add(SaveFile, RequestNumber)
            Dim Getter As New GetterClass(context)
            Getter.URL = URL
            Getter.SaveFile = SaveFile
            AddHandler Getter.FileGot, Sub(GotURL As String, GotFile As String)
                                           If Downloads(GotFile) = RequestNumber Then RasterManager.InsertRaster(GotFile, Transparent, DownLeft, UpRight, Doc)
                                           Downloaded(GotFile)
                                       End Sub
            AddHandler Getter.FileGotError, Sub(ErrorCode As Integer, GotFile As String)
                                                ' A file that is no image stays after the retries; it would be taken for a cached one.
                                                If IO.File.Exists(GotFile) Then IO.File.Delete(GotFile)
                                                Doc.Editor.WriteMessage(vbLf & Config.AppName & " (" & ErrorCode & "): " & Getter.URL & vbLf)
                                                Downloaded(GotFile)
                                            End Sub
            lbUpdating.Visible = True
            Getter.DownloadPage(Proxy(Config.Services.ItemById(Config.ActServiceID)))
        End If
    End Sub

    Private Sub Downloaded(SaveFile As String)
        Downloads.Remove(SaveFile)
        lbUpdating.Visible = Downloads.Count > 0
    End Sub

    Private Function Proxy(Srv As OGCMaps.Service) As IWebProxy
        If Not (Config.UseProxy And Srv.UseProxy) Then Return Nothing
        Dim WP As WebProxy
        If Config.Services.getProxyBypassList <> "" Then
            WP = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True, Config.Services.getProxyBypassList.Split(";"))
        Else
            WP = New WebProxy(Config.ProxyServer & ":" & Config.ProxyPort, True)
        End If
        WP.Credentials = New NetworkCredential(Config.ProxyUser, Config.ProxyPwd)
        Return WP
    End Function
End Class
