Imports System.Threading
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports ConfigLoader
Imports G_Irudia

' The view of the AutoCAD stand-in (no window: SCREENSIZE 1024x640); GetBG against the local services (stubs/services/start.sh).
Public Class BackgroundTests
    ''' <summary>
    ''' Loads the config once, zooms the view to the given window, then builds the request for the
    ''' service box in EPSG 25830. The zoom has to come first because the request's box and pixel
    ''' size follow the view it finds.
    ''' </summary>
    Private Shared Function ViewRequest(ServiceBox As OGCConnections.BoundingBox, XMin As Double, YMin As Double, XMax As Double, YMax As Double) As ExtensionPeticion
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Zooming.ZoomWindow(XMin, YMin, XMax, YMax)
        Return New ExtensionPeticion(ServiceBox, 25830)
    End Function

    <Fact>
    Public Sub Request_InsideTheBox_KeepsTheView_AndSnapsTheScale()
        ' 10000 m high over 640 px: 5000 * 7086.61 / 640 = 55364, nearest configured scale 50000.
        Dim e = ViewRequest(New OGCConnections.BoundingBox(500000, 4700000, 560000, 4760000), 512000, 4725000, 528000, 4735000)
        ' The view lies wholly inside the service box, so the request box is the view itself,
        ' written with "; " between the values.
        Assert.Equal("512000; 4725000; 528000; 4735000", e.Box.toString("; "))
        ' Nothing is clipped, so the image keeps the full 1024x640 screen size.
        Assert.Equal({1024, 640}, {e.Largura, e.Altura})
        Assert.Equal(50000, e.Escala)
    End Sub

    <Fact>
    Public Sub Request_IsClippedToTheBox_AtTheViewsResolution()
        ' 15.625 m a pixel: the 9000 m left of 521000 are 576 px.
        Dim e = ViewRequest(New OGCConnections.BoundingBox(500000, 4700000, 521000, 4760000), 512000, 4725000, 528000, 4735000)
        Assert.Equal("512000; 4725000; 521000; 4735000", e.Box.toString("; "))
        ' Only the east side is cut, so the width drops to 576 px while the height stays 640.
        Assert.Equal({576, 640}, {e.Largura, e.Altura})
    End Sub

    <Fact>
    Public Sub Request_OutsideTheBox_HasScaleMinusOne()
        ' The service box starts at 600000, east of the view's 528000, so the two boxes don't
        ' overlap and Escala is -1.
        Assert.Equal(-1, ViewRequest(New OGCConnections.BoundingBox(600000, 4700000, 660000, 4760000), 512000, 4725000, 528000, 4735000).Escala)
    End Sub

    <Fact>
    Public Sub TileMatrix_GivesTheTilesOverTheBox()
        ' At 1:3125 a 256 px tile of 0.28 mm pixels spans 224 m.
        Dim m As New TileMatrix With {.eScale = 3125, .EPSG = "25830", .TopLeftPointX = 500000, .TopLeftPointY = 4760000, .BottomRightPointX = 560000, .BottomRightPointY = 4700000}
        m.Calculate()
        ' Tiles are 224 m, counted east from 500000 and south from 4760000. X 300..500 gives
        ' columns 1..2, and 200..500 m below the top gives rows 0..2.
        Dim tiles = m.getTilesForMap(500300, 4759500, 500500, 4759800)
        ' The six tiles come column by column, each column listing its rows in order.
        Assert.Equal({"1,0", "1,1", "1,2", "2,0", "2,1", "2,2"}, tiles.Select(Function(t) t.TileCol & "," & t.TileRow))
        ' Tile (1,0) spans x 224..448 m and the top 224 m, giving 500224..500448 by
        ' 4759776..4760000.
        Assert.Equal({500224.0, 4759776, 500448, 4760000}, {tiles(0).XMin, tiles(0).YMin, tiles(0).XMax, tiles(0).YMax})
    End Sub

    <Fact>
    Public Sub TileMatrix_LeavesOutTheTilesPastItsEdges()
        Dim m As New TileMatrix With {.eScale = 3125, .EPSG = "25830", .TopLeftPointX = 500000, .TopLeftPointY = 4760000, .BottomRightPointX = 560000, .BottomRightPointY = 4700000}
        m.Calculate()
        ' This box runs west of the matrix and above its top edge, so of all the tiles it touches
        ' only column 0, row 0 lies inside.
        Dim tiles = m.getTilesForMap(499500, 4759800, 500100, 4760300)
        Assert.Equal({"0,0"}, tiles.Select(Function(t) t.TileCol & "," & t.TileRow))
    End Sub

    ''' <summary>A getter used again reports the address of its own download, not the one before.</summary>
    <Fact>
    Public Sub Getter_ReusedForAnotherAddressThatGivesNoImage_KeepsThatAddress()
        ' A plain SynchronizationContext is used here, and the error handler counts failures so
        ' the loop below can wait for each download to end.
        Dim Getter As New GetterClass(New SynchronizationContext)
        Dim Errors As Integer = 0
        AddHandler Getter.FileGotError, Sub(Code, File) Errors += 1
        ' Neither address yields an image, so each download should end by raising FileGotError.
        For Each Address In {"http://127.0.0.1:8480/cgi-bin/wms?SERVICE=WMS&REQUEST=GetMap&LAYERS=none", "http://127.0.0.1:8480/cgi-bin/wms?SERVICE=WMS&REQUEST=GetMap&LAYERS=other"}
            Dim Before = Errors
            Getter.URL = Address
            Getter.SaveFile = IO.Path.GetTempFileName
            Getter.DownloadPage(Nothing)
            ' Polls every 10 ms for up to 30 s until the error count rises. On timeout the loop
            ' simply falls through to the assertion.
            Dim Limit = DateTime.Now.AddSeconds(30)
            While Errors = Before AndAlso DateTime.Now < Limit
                Thread.Sleep(10)
            End While
            ' This is checked after every download, so on the second pass a URL kept from the
            ' first address would fail.
            Assert.Equal(Address, Getter.URL)
        Next
    End Sub

    Private Shared Function DrawingPicture() As String
        ' A GUID in the name keeps each picture file unique, and the 2x2 bitmap is enough for an
        ' image definition.
        Dim File As String = IO.Path.Combine(IO.Path.GetTempPath, "picture_" & Guid.NewGuid.ToString("N") & ".png")
        Using Picture As New Drawing.Bitmap(2, 2)
            Picture.Save(File, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return File
    End Function

    <Fact>
    Public Sub InsertRaster_TheSameFileTwice_KeepsBothImages()
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim File = DrawingPicture()
        Try
            RasterManager.InsertRaster(File, False, New Point3d(0, 0, 0), New Point3d(1, 1, 0), doc)
            RasterManager.InsertRaster(File, False, New Point3d(1, 0, 0), New Point3d(2, 1, 0), doc)
            ' The same file is inserted twice at different places, and model space must then hold
            ' two RasterImage entities.
            Assert.Equal(2, DrawingImages(doc.Database).Count)
        Finally
            ' Runs in Finally so the images never stay in the active document, which the other
            ' tests share.
            RasterManager.EraseRaster(doc)
        End Try
    End Sub

    <Fact>
    Public Sub EraseRaster_ThatFails_LeavesTheNextCallFree()
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' Puts an empty DBDictionary, not an image definition, under a key that starts with the
        ' app name. The test expects EraseRaster to throw when it meets it.
        Dim Key As String = Config.AppName & "_no_image"
        Dim Dict As DBDictionary
        Using tr = doc.Database.TransactionManager.StartTransaction
            Dict = CType(tr.GetObject(RasterImageDef.CreateImageDictionary(doc.Database), OpenMode.ForWrite), DBDictionary)
            Dict.SetAt(Key, New DBDictionary)
        End Using
        Assert.ThrowsAny(Of Exception)(Sub() RasterManager.EraseRaster(doc))
        ' The entry is removed after the throw. Locked must then be False, so the failed call did
        ' not leave the manager blocked.
        Dict.Remove(Key)
        Assert.False(RasterManager.Locked)
    End Sub

    <Theory>
    <InlineData("1.3.0", "VERSION=1.3.0&BBOX=43,-3,44,-2&CRS=EPSG:4326&WIDTH=200&HEIGHT=200&FORMAT=image/png&TRANSPARENT=TRUE&LAYERS=municipalities,lakes&STYLES=default,")>
    <InlineData("1.1.1", "VERSION=1.1.1&BBOX=-3,43,-2,44&SRS=EPSG:4326&")>
    Public Sub GetMapURL_FollowsTheVersion(Version As String, Expected As String)
        Dim srv As New OGCMaps.Service(1, True, "", Nothing, "G-Irudia", OGCMaps.MapType.WMS) With {.URL = "http://127.0.0.1:8480/cgi-bin/wms?", .Version = Version}
        Dim map As New OGCMaps.WMS(srv) With {.SRS = "EPSG:4326", .ImageFormat = "image/png", .Transparent = True}
        map.Layers.Add("municipalities", "", "default", "", True)
        map.Layers.Add("lakes", "", "", "", True)
        Dim url As String = MapGettingFunctions.GetMapURL(srv, map, -3, 43, -2, 44, 200, 200)
        ' The URL must start with the service URL, followed by SERVICE and REQUEST.
        Assert.StartsWith("http://127.0.0.1:8480/cgi-bin/wms?SERVICE=WMS&REQUEST=GetMap&", url)
        ' Version 1.3.0 with EPSG:4326 writes CRS and a latitude-first BBOX, while 1.1.1 writes
        ' SRS and keeps longitude first. The empty style of "lakes" leaves an empty entry after
        ' the comma.
        Assert.Contains(Expected, url)
    End Sub

    <Theory>
    <InlineData(1000, 0)>
    <InlineData(50, 2)>
    <InlineData(1, 5)>
    Public Sub WMTSLevel_IsTheNearestResolution(Resolution As Double, Level As Integer)
        Dim schema As New BruTile.Wmts.WmtsTileSchema
        For i As Integer = 0 To 5
            ' Resolutions halve from 234.375. For 50 the nearest is 58.59 at level 2, not 29.30.
            ' For 1 it is 7.32 at level 5. For 1000 it is the coarsest, level 0.
            schema.Resolutions.Add(i, New BruTile.Resolution(i, 234.375 / 2 ^ i))
        Next
        Assert.Equal(Level, MapGettingFunctions.WMTSLevel(schema, Resolution))
    End Sub

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    Public Sub GetBG_PutsImagesCoveringTheView_AndRemoveBGTakesThemAway(ServiceID As Integer)
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        ' The active IDs live in the shared Config, so they are saved here and restored in
        ' Finally.
        Dim active = {Config.ActServiceID, Config.ActMapID}
        Config.ActServiceID = ServiceID
        Config.ActMapID = 1
        Config.clearCurrentMapCache()
        Try
            Dim doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Zooming.ZoomWindow(512000, 4725000, 528000, 4735000)
            ' Built after the zoom, this request's box is the area the downloaded images must
            ' cover.
            Dim view As New ExtensionPeticion(Config.getServiceBox, Config.ActSRID)
            Dim lb As New Label With {.Visible = False}
            Dim getter As New MapGettingFunctions(doc, lb, New WindowsFormsSynchronizationContext)
            ' GetBG returns with the label shown, and the label going hidden is the sign that the
            ' work has finished.
            getter.GetBG(False)
            Assert.True(lb.Visible)
            Dim limit = DateTime.Now.AddSeconds(60)
            While lb.Visible AndAlso DateTime.Now < limit
                ' DoEvents pumps this thread's messages so that work posted to the
                ' WindowsFormsSynchronizationContext can run while the test waits.
                Application.DoEvents()
                Thread.Sleep(10)
            End While
            Dim images = DrawingImages(doc.Database)
            Assert.NotEmpty(images)
            For Each image In images
                Dim file As String = CType(doc.Database.TransactionManager.StartTransaction.GetObject(image.ImageDefId, OpenMode.ForRead), RasterImageDef).SourceFileName
                ' Every image file must start with the PNG signature bytes.
                Assert.Equal({&H89, &H50, &H4E, &H47}, IO.File.ReadAllBytes(file).Take(4).Select(Function(b) CInt(b)))
            Next
            ' Taken together, the images' origins and X extents must reach past both the west and
            ' the east edges of the view.
            Assert.True(images.Min(Function(i) i.Orientation.Origin.X) <= view.Box.XMin AndAlso images.Max(Function(i) i.Orientation.Origin.X + i.Orientation.Xaxis.X) >= view.Box.XMax)
            ' In the same way, the Y extents must reach past the south and north edges.
            Assert.True(images.Min(Function(i) i.Orientation.Origin.Y) <= view.Box.YMin AndAlso images.Max(Function(i) i.Orientation.Origin.Y + i.Orientation.Yaxis.Y) >= view.Box.YMax)
            getter.RemoveBG()
            ' After RemoveBG, model space holds no raster images at all.
            Assert.Empty(DrawingImages(doc.Database))
        Finally
            Config.ActServiceID = active(0)
            Config.ActMapID = active(1)
        End Try
    End Sub

    Private Shared Function DrawingImages(db As Database) As List(Of RasterImage)
        Using tr = db.TransactionManager.StartTransaction
            Dim modelSpace = CType(tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead), BlockTableRecord)
            Return modelSpace.Cast(Of ObjectId).Select(Function(id) tr.GetObject(id, OpenMode.ForRead)).OfType(Of RasterImage).ToList
        End Using
    End Function
End Class
