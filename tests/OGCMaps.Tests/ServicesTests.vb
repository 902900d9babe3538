Imports System.IO
Imports System.Windows.Forms
Imports OGCMaps

''' <summary>
''' Each test writes its own services folder beside OGCMaps.dll and puts the shipped one back after.
''' </summary>
Public Class ServicesTests
    Implements IDisposable

    ''' <summary>
    ''' The folder sits beside the OGCMaps assembly because Services reads its configuration files
    ''' from there.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetDirectoryName(GetType(Services).Assembly.Location), "services")
    ''' <summary>
    ''' A new GUID for each instance keeps this backup of the shipped folder apart from those of
    ''' other runs.
    ''' </summary>
    Private ReadOnly Backup As String = Path.Combine(Path.GetTempPath(), "ogcmaps_backup_" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Service 1 points its WebSource attribute at this file, which holds its remote maps.
    ''' </summary>
    Private ReadOnly Remote As String = Path.Combine(Path.GetTempPath(), "ogcmaps_remote_" & Guid.NewGuid.ToString("N") & ".xml")
    Private ReadOnly Lang As New Internationalization.Language("en")

    Public Sub New()
        ' xUnit builds a new instance for each test, so this move and the restore in Dispose wrap
        ' every test; without the move, CreateDirectory would reuse the shipped files.
        If Directory.Exists(Dir) Then Directory.Move(Dir, Backup)
        Directory.CreateDirectory(Dir)
        ' Service 1 has no proxy and a remote map source; service 2 uses the proxy and gives its
        ' type in lower case.
        Dim svcs = <Services>
                       <Service id="1" useproxy="0" WebSource=<%= Remote %>><Name>W</Name><Abstract/><URL>http://127.0.0.1:8480/cgi-bin/wms?</URL><Type>WMS</Type><Version>1.3.0</Version></Service>
                       <Service id="2" useproxy="1"><Name>T</Name><Abstract/><URL>http://localhost:8480/cgi-bin/mapcache/wmts?</URL><Type>wmts</Type><Version>1.0.0</Version></Service>
                   </Services>
        svcs.Save(Path.Combine(Dir, "Services.xml"))
        ' Each maps file is named Service_<id>_Maps.xml after the id of its service.
        MapsFile(1, "Local").Save(Path.Combine(Dir, "Service_1_Maps.xml"))
        MapsFile(7, "Remote").Save(Remote)
        ' A WMTS map keeps its matrix set in TileMatrix, which the tests later read back through
        ' SRS.
        Dim wmts = <Maps><Map id="1" locked="1"><Name>Base</Name><LayerName>basemap</LayerName><WMTS>0</WMTS><ImageFormat>image/png</ImageFormat><TileMatrix>utm25830</TileMatrix></Map></Maps>
        wmts.Save(Path.Combine(Dir, "Service_2_Maps.xml"))
    End Sub

    Private Shared Function MapsFile(Id As Integer, Name As String) As XElement
        ' Mode 1 is read back as MapMode.TiledMap, and only the municipalities layer is queryable.
        Return <Maps><Map id=<%= Id %> locked="0"><Name><%= Name %></Name><WMS>0</WMS><Transparent>True</Transparent><ImageFormat>image/png</ImageFormat><SRS>EPSG:25830</SRS><Mode>1</Mode>
                   <Layers>
                       <Layer><Name>municipalities</Name><Title>Municipalities</Title><StyleName>default</StyleName><LegendURL>default</LegendURL><Queryable>True</Queryable></Layer>
                       <Layer><Name>roads</Name><Title>Roads</Title><StyleName>default</StyleName><LegendURL>default</LegendURL><Queryable>False</Queryable></Layer>
                   </Layers></Map></Maps>
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The test folder is removed before the backup is moved back, because Directory.Move fails
        ' when the target already exists.
        Directory.Delete(Dir, True)
        If Directory.Exists(Backup) Then Directory.Move(Backup, Dir)
        File.Delete(Remote)
    End Sub

    Private Function Load() As Services
        Return Services.Load(Lang, "Test")
    End Function

    <Fact>
    Public Sub Load_Reads_Services_And_Their_Maps()
        Dim svcs = Load()
        Assert.Equal(2, svcs.Count)
        ' ItemById looks maps and services up by their id attribute, not by position.
        Dim wms As WMS = svcs.ItemById(1).Maps.ItemById(1)
        Assert.Equal("Local", wms.Name)
        Assert.Equal(MapMode.TiledMap, wms.MapMode)
        ' Only queryable layers are named for feature info, so roads is left out.
        Assert.Equal({"municipalities"}, wms.Layers.GetNamesAsListForFeatureInfo)
        Assert.Equal("Roads", wms.Layers.GetTitle4LayerName("roads"))
        ' The Type text "wmts" is matched without case.
        Assert.Equal(MapType.WMTS, svcs.ItemById(2).Type)
        Dim wmts As WMTS = svcs.ItemById(2).Maps.Item(1)
        Assert.True(wmts.Locked)
        Assert.Equal("basemap", wmts.LayerName)
        Assert.Equal("utm25830", wmts.SRS)
    End Sub

    <Fact>
    Public Sub Added_Service_And_Maps_Are_Read_Back_After_Reload()
        Dim svcs = Load()
        ' Add returns the new service id; with ids 1 and 2 already taken, it is 3.
        Dim id As Integer = svcs.Add("New", "", "http://127.0.0.1:8480/other?", "WMS", "1.1.1")
        Dim maps As WMSMaps = svcs.ItemById(id).Maps
        Dim wms As WMS = maps.ItemById(maps.Add("Added", 0, False, "image/jpeg", "EPSG:4326", MapMode.FullMap))
        wms.Layers.Add("roads", "Roads", "default", "default", True)
        ' The WMS maps are written only by this explicit Save; the WMTS Add below has no Save
        ' after it, yet its map is read back, so that Add writes the file itself.
        maps.Save()
        CType(svcs.ItemById(2).Maps, WMTSMaps).Add("Mercator", Nothing, "basemap", "image/png", "GoogleMapsCompatible")

        ' Loading again reads everything from disk, so the assertions below check what was saved,
        ' not what is held in memory.
        svcs = Load()
        Assert.Equal(3, id)
        Assert.Equal("http://127.0.0.1:8480/other?", svcs.ItemById(3).URL)
        wms = svcs.ItemById(3).Maps.ItemById(1)
        Assert.Equal("image/jpeg", wms.ImageFormat)
        Assert.Equal({"roads"}, wms.Layers.GetNamesAsList)
        ' The added WMTS map takes id 2 after the existing map 1, and its matrix set comes back
        ' through SRS.
        Assert.Equal("GoogleMapsCompatible", svcs.ItemById(2).Maps.ItemById(2).SRS)
    End Sub

    <Fact>
    Public Sub Remote_Maps_Are_Negative_Locked_And_Not_Saved()
        Dim maps = Load().ItemById(1).Maps
        ' The count is the local map with id 1 plus the one remote map.
        Assert.Equal(2, maps.Count)
        ' The remote map with id 7 is listed under -7 and is locked, while the local map keeps its
        ' own id and stays unlocked.
        Assert.True(maps.ItemById(-7).Locked)
        Assert.False(maps.ItemById(1).Locked)
        maps.Save()
        ' Save writes only local maps, so the remote map's name must not reach the service's own
        ' maps file.
        Assert.DoesNotContain("Remote", File.ReadAllText(maps.GetConfigFile))
    End Sub

    <Fact>
    Public Sub Duplicate_Id_Or_URL_Is_Refused()
        Dim svcs = Load()
        ' Add shows a message box for each refusal; the timer closes it from inside its modal loop.
        ClosingBoxes(Sub()
                         ' The first Add is refused because id 2 is taken, the second because its
                         ' URL is already service 1's.
                         svcs.Add(New Service(2, True, "", Lang, "Test", MapType.WMS) With {.URL = "http://127.0.0.1:8480/x?"})
                         svcs.Add("Same", "", "http://127.0.0.1:8480/cgi-bin/wms?", "WMS", "1.3.0")
                     End Sub)
        ' Neither refused service joins the list, and the reload shows that neither was written to
        ' disk.
        Assert.Equal(2, svcs.Count)
        Assert.Equal(2, Load().Count)
    End Sub

    ''' <summary>Runs the action while a timer closes the message boxes it shows.</summary>
    Private Shared Sub ClosingBoxes(Action As Action)
        ' A Windows Forms timer ticks through the UI thread's message loop, which a modal message
        ' box keeps running, so Tick fires while Action is blocked.
        Using closer As New Timer With {.Interval = 200}
            ' Every open form is closed on each tick, so any number of boxes shown one after
            ' another are dismissed.
            AddHandler closer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(f) f.Close())
            closer.Start()
            Action()
        End Using
    End Sub

    <Fact>
    Public Sub Load_Does_Not_Rewrite_The_Files_After_Refusing_A_Duplicate()
        Dim file = Path.Combine(Dir, "Services.xml")
        ' Two services share id 1, and service 2 takes its remote maps from the temporary file.
        Dim svcs = <Services>
                       <Service id="1" useproxy="0"><Name>A</Name><Abstract/><URL>http://127.0.0.1:8480/a?</URL><Type>WMS</Type><Version>1.3.0</Version></Service>
                       <Service id="1" useproxy="0"><Name>Twin</Name><Abstract/><URL>http://127.0.0.1:8480/twin?</URL><Type>WMS</Type><Version>1.3.0</Version></Service>
                       <Service id="2" useproxy="0" WebSource=<%= Remote %>><Name>B</Name><Abstract/><URL>http://127.0.0.1:8480/b?</URL><Type>WMS</Type><Version>1.3.0</Version></Service>
                   </Services>
        svcs.Save(file)
        ' Remote maps with a duplicate id come before the local file is read; its map must stay.
        Dim remoteMaps = MapsFile(7, "Remote")
        ' The remote file now lists maps 7, 7 again and 8, so one of them is a duplicate when the
        ' remote maps are read.
        remoteMaps.Add(MapsFile(7, "Twin").Elements, MapsFile(8, "Other").Elements)
        remoteMaps.Save(Remote)
        MapsFile(1, "Local").Save(Path.Combine(Dir, "Service_2_Maps.xml"))
        Dim maps As IMaps = Nothing
        ' Loading shows boxes for both the duplicate service id and the duplicate remote map.
        ClosingBoxes(Sub() maps = Load().ItemById(2).Maps)
        ' The refused twin service is still in the file, so refusing it during Load did not save
        ' the list back.
        Assert.Contains("Twin", IO.File.ReadAllText(file))
        ' Map 1 from service 2's local file is still read after the remote duplicate has been
        ' refused.
        Assert.Equal("Local", maps.ItemById(1).Name)
    End Sub

    <Fact>
    Public Sub Maps_Added_After_A_Failed_Load_Are_Saved()
        Dim service As New Service(5, True, "", Lang, "Test", MapType.WMS)
        ' The maps file is cut off after its opening tags, so reading it fails.
        IO.File.WriteAllText(service.Maps.GetConfigFile, "<Maps><Map>")
        ClosingBoxes(Sub() Assert.ThrowsAny(Of Exception)(Sub() service.Maps.Load()))
        CType(service.Maps, WMSMaps).Add("Added", 0, False, "image/png", "EPSG:25830", MapMode.TiledMap)
        ' The Add writes the file even though the Load before it failed.
        Assert.Contains("Added", IO.File.ReadAllText(service.Maps.GetConfigFile))
    End Sub

    <Fact>
    Public Sub DeleteById_Removes_The_Map_From_The_File()
        ' DeleteById writes the change to the file, since a fresh Load finds no map left for
        ' service 2.
        Load().ItemById(2).Maps.DeleteById(1)
        Assert.Equal(0, Load().ItemById(2).Maps.Count)
    End Sub

    <Fact>
    Public Sub All_Maps_Ids_Are_Map_At_Service()
        ' Each row id is the map id, an "@", and then the service id.
        Dim ids = Load().getAllMapsAsDataSet.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("id").ToString)
        ' Service 1's remote map is listed before its local map, and service 2's map comes last.
        Assert.Equal({"-7@1", "1@1", "1@2"}, ids)
    End Sub

    <Fact>
    Public Sub Proxy_Bypass_Lists_The_Hosts_Of_Services_Without_Proxy()
        ' Only service 1 has useproxy="0", so the list holds its URL cut down to scheme, host and
        ' port, and service 2 is left out.
        Assert.Equal("http://127.0.0.1:8480", Load().getProxyBypassList)
    End Sub
End Class
