Imports OGCConnections

Public Class ConnectionsTests
    ''' <summary>
    ''' The capabilities sample is read from the test output folder, so wmts.xml must be copied
    ''' there with the build; every test in this class opens it by path rather than over HTTP.
    ''' </summary>
    Private ReadOnly WmtsFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wmts.xml")

    <Fact>
    Public Sub Reads_Layers_Formats_And_Tile_Matrix_Sets()
        Dim info As New WMTSServiceInfo(WmtsFile, Nothing)
        Assert.Equal("1.0.0", info.Version)
        Assert.Equal({"demo"}, info.GetLayers)
        ' The layer is asked for as "DEMO" and still answers, so GetLayerFormats matches layer
        ' names without case; the formats come back in the order the document lists them.
        Assert.Equal({"image/png", "image/jpeg"}, info.GetLayerFormats("DEMO"))
        Assert.Equal({"EPSG25830", "GoogleMapsCompatible"}, info.GetLayerTileMatrixes("demo"))
        ' An unknown layer gives an empty list rather than Nothing or an exception.
        Assert.Empty(info.GetLayerFormats("other"))
    End Sub

    <Fact>
    Public Sub Box_Of_A_Layer_In_A_Matrix_Set()
        Dim connections As New WMTSConnections
        ' getConnectionByURL registers the connection, which is why index 0 can be used further
        ' down without another lookup.
        Assert.NotNull(connections.getConnectionByURL(WmtsFile, True, Nothing))
        Dim box As BoundingBox = connections.getBoundingBoxByURL(WmtsFile, "demo", "EPSG25830", Nothing)
        ' toString joins MinX, MinY, MaxX and MaxY with the given separator, and whole values are
        ' printed without decimals.
        Assert.Equal("500000;4700000;560000;4760000", box.toString(";"))
        box = connections.getBoundingBoxByIndex(0, "demo", "GoogleMapsCompatible")
        Assert.Equal(-20037508.342789, box.XMin)
        Assert.Equal(20037508.342789, box.YMax)
        ' Unlike layer names, the matrix set name is matched with case, so the lower-case spelling
        ' finds no box and Nothing comes back.
        Assert.Null(connections.getBoundingBoxByIndex(0, "demo", "googlemapscompatible"))
    End Sub

    <Fact>
    Public Sub Reads_Service_And_Contact_Fields()
        Dim info As New WMTSServiceInfo(WmtsFile, Nothing)
        Assert.Equal("Local tiles", info.Title)
        Assert.Equal("Tiles of the local WMS", info.Abstract)
        Assert.Equal("Test maps", info.ContactOrganization)
        Assert.Equal("Ane Etxeberria", info.ContactPerson)
        Assert.Equal("pointOfContact", info.ContactPosition)
        Assert.Equal("maps@example.org", info.ContactElectronicMailAddress)
        Assert.Equal("+34 945 000 000", info.ContactVoiceTelephone)
        Assert.Equal("+34 945 000 001", info.ContactFacsimileTelephone)
        Assert.Equal("Kale Nagusia 1 01001" & vbNewLine & "Gasteiz(Araba)" & vbNewLine & "Spain", info.Address)
    End Sub

    <Fact>
    Public Sub Tile_Urls_From_Template_Or_Key_Value_Pairs()
        ' Each layer yields one tile source per format and matrix set; filtering on the schema
        ' name keeps the EPSG25830 ones, which are then told apart by format.
        Dim sources = New WMTSServiceInfo(WmtsFile, Nothing).TileSources.Where(Function(s) s.Schema.Name = "EPSG25830").ToList
        Dim png = sources.Single(Function(s) s.Schema.Format = "image/png")
        Assert.Equal(117.1875, png.Schema.Resolutions(1).UnitsPerPixel, 6)
        ' The PNG source fills a REST template, so layer, style, matrix set and the tile's level,
        ' row and column become path segments.
        Assert.Equal("http://127.0.0.1:8480/cgi-bin/mapcache/wmts/1.0.0/demo/default/EPSG25830/1/0/1.png", TileUrl(png))
        ' The JPEG source has no template and uses key-value pairs instead; the format value is
        ' URL-encoded, with its slash written as %2F.
        Assert.Equal("http://127.0.0.1:8480/cgi-bin/mapcache/wmts?SERVICE=WMTS&REQUEST=GetTile&VERSION=1.0.0&LAYER=demo&STYLE=default&TILEMATRIXSET=EPSG25830&TILEMATRIX=1&TILEROW=0&TILECOL=1&FORMAT=image%2Fjpeg",
                     TileUrl(sources.Single(Function(s) s.Schema.Format = "image/jpeg")))
    End Sub

    ''' <summary>The address of the tile at column 1, row 0 of level 1.</summary>
    Private Shared Function TileUrl(Source As BruTile.ITileSource) As String
        ' TileIndex takes column, row and level in that order, so (1, 0, 1) is column 1, row 0 of
        ' level 1; GetUri belongs to HttpTileSource, so the cast fails for any other kind of
        ' source.
        Return CType(Source, BruTile.Web.HttpTileSource).GetUri(New BruTile.TileInfo With {.Index = New BruTile.TileIndex(1, 0, 1)}).AbsoluteUri
    End Function

    ''' <summary>The EPSG:4326 service box of the capabilities, served on a free port of this machine.</summary>
    Private Shared Function ServiceBox(Capabilities As String) As BoundingBox
        Dim port As Integer
        ' Binding to port 0 lets the system pick a free port; the listener is stopped at once so
        ' that HttpListener can take that port.
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start() : port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port : probe.Stop()
        Dim url As String = "http://127.0.0.1:" & port & "/wms?"
        Using server As New Net.HttpListener
            server.Prefixes.Add("http://127.0.0.1:" & port & "/")
            server.Start()
            Dim body As Byte() = Text.Encoding.UTF8.GetBytes(Capabilities)
            ' BeginGetContext is called only once, so exactly one request is answered; a second
            ' fetch of the capabilities would get no reply.
            server.BeginGetContext(Sub(result)
                                       Dim context = server.EndGetContext(result)
                                       context.Response.ContentType = "application/vnd.ogc.wms_xml"
                                       context.Response.OutputStream.Write(body, 0, body.Length)
                                       context.Response.Close()
                                   End Sub, Nothing)
            Dim connections As New WMSConnections
            ' A fresh WMSConnections returns index 1 for its first registered URL, so these
            ' indexes do not start at 0 as the WMTS ones above do.
            Assert.Equal(1, connections.getConnectionIndexByURL(url, True, Nothing))
            ' The URL is upper-cased before the lookup, so the box is found only if
            ' getBoundingBoxByURL matches the registered URL without case.
            Return connections.getBoundingBoxByURL(url.ToUpper, "EPSG:4326", Nothing)
        End Using
    End Function

    <Fact>
    Public Sub Wms_Service_Box_In_Another_Srs()
        ' The saved capabilities of the local MapServer.
        Dim box As BoundingBox = ServiceBox(IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wms.xml")))
        ' Three decimal places are compared because the box is reached through another SRS rather
        ' than read verbatim.
        Assert.Equal(-3.0, box.XMin, 3)
        Assert.Equal(42.4523, box.YMin, 3)
        Assert.Equal(-2.264, box.XMax, 3)
        Assert.Equal(42.9903, box.YMax, 3)
    End Sub

    <Fact>
    Public Sub Failed_GetCapabilities_Address_Reports_The_Server_Error()
        ' The address already asks for the capabilities, so there is no retry: the 404 itself comes out.
        Dim url As String = "http://127.0.0.1:8480/cgi-bin/nothere?service=wmts&request=GetCapabilities"
        ' The WebException's message carries the HTTP status, and that is what is matched.
        Assert.Contains("404", Assert.Throws(Of Net.WebException)(Function() New WMTSServiceInfo(url, Nothing)).Message)
    End Sub

    <Fact>
    Public Sub Wms_Service_Box_Declared_Only_In_Another_Code()
        ' The layers of wms.xml declare their boxes in EPSG:3857 alone, which is neither asked for nor a
        ' fallback; the top layer has its geographic box, as the local MapServer writes it.
        Dim caps As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "wms.xml"))
        ' Every BoundingBox element in the file is replaced by the same EPSG:3857 box, so no layer
        ' declares a box in the code that is asked for.
        caps = Text.RegularExpressions.Regex.Replace(caps, "<BoundingBox [^>]*/>", "<BoundingBox SRS=""EPSG:3857"" minx=""-333958.47"" miny=""5228627.44"" maxx=""-252027.33"" maxy=""5310449.87"" />")
        ' A LatLonBoundingBox is inserted after each EPSG:4326 SRS entry; the expected string
        ' repeats these exact values, so the service box is taken from it unchanged rather than
        ' reprojected.
        caps = caps.Replace("<SRS>EPSG:4326</SRS>", "<SRS>EPSG:4326</SRS><LatLonBoundingBox minx=""-3.000000"" miny=""42.450009"" maxx=""-2.263996"" maxy=""42.992663"" />")
        Assert.Equal("-3;42.450009;-2.263996;42.992663", ServiceBox(caps).toString(";"))
    End Sub
End Class
