Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports ConfigLoader
Imports G_Irudia
Imports OGCMaps

' The tests of this project share ConfigLoader.Config and the services folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The wizards' last step and the WMTS editor, against the local services. Each test works on the
''' shipped services folder and puts it back after; a timer closes the message boxes shown.
''' </summary>
Public Class WizardTests
    Implements IDisposable

    ''' <summary>
    ''' The folder sits beside the assembly holding Services. The backup is a sibling folder with a
    ''' GUID suffix, so it never clashes with an older one.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetDirectoryName(GetType(Services).Assembly.Location), "services")
    Private ReadOnly Backup As String = Dir & "_" & Guid.NewGuid.ToString("N")
    Private ReadOnly Active As Integer()
    Private ReadOnly Palette As GMain
    Private MessageShown As Boolean = False

    Public Sub New()
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        ' xUnit builds a new instance for each test, so each test copies the folder before Config
        ' reloads it and gets its own backup and Dispose.
        My.Computer.FileSystem.CopyDirectory(Dir, Backup)
        Config.LoadServices()
        Active = {Config.ActServiceID, Config.ActMapID}
        Palette = New GMain
    End Sub

    ''' <summary>
    ''' Order matters here. The folder is replaced from the backup and services are reloaded before
    ''' the saved active IDs are set back and saved.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Dir, True)
        Directory.Move(Backup, Dir)
        Config.LoadServices()
        Config.ActServiceID = Active(0)
        Config.ActMapID = Active(1)
        Config.Save()
    End Sub

    Private Shared Function FirstOf(Type As MapType) As Service
        ' Services are read by position from 1 to Count. First throws if no service has the type.
        Return Enumerable.Range(1, Config.Services.Count).Select(Function(i) Config.Services.Item(i)).First(Function(s) s.Type = Type)
    End Function

    Private Shared Function Find(Of T As Control)(Parent As Control, Name As String) As T
        ' The first match is cast to T. If no control has that name, indexing the empty result
        ' throws.
        Return Parent.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>Runs a form's private event handler, as its control would.</summary>
    Private Shared Sub Run(Form As Form, Handler As String)
        ' The handler name must match the private method exactly. Otherwise GetMethod returns
        ' Nothing and the call fails.
        Form.GetType.GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>The wizard loaded with the service active, then entering its map page.</summary>
    Private Shared Function AtMapPage(Wizard As Form, Service As Service) As Form
        ' Sets the active service, runs the load handler, then selects the second tab and runs its
        ' Enter handler.
        Config.ActServiceID = Service.id
        Run(Wizard, "Asistant_Load")
        Find(Of TabControl)(Wizard, "tcAsistant").SelectTab(1)
        Run(Wizard, "TabPage2_Enter")
        Return Wizard
    End Function

    Private Sub WithMessages(Action As Action)
        ' Every 200 ms tick closes each form in Application.OpenForms and sets MessageShown. The
        ' timer is disposed once Action returns.
        Using Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub() Application.OpenForms.Cast(Of Form).ToList.ForEach(Sub(Shown)
                                                                                              MessageShown = True
                                                                                              Shown.Close()
                                                                                          End Sub)
            Closer.Start()
            Action()
        End Using
    End Sub

    Private Shared Function SavedMap(Service As Service, MapID As Integer) As IMap
        ' Services are loaded afresh from disk, so this checks what was saved, not the objects in
        ' memory.
        Return Services.Load(Config.Lang, Config.AppName).ItemById(Service.id).Maps.ItemById(MapID)
    End Function

    <Fact>
    Public Sub WmsWizardSavesTheCheckedLayersAsTheActiveMap()
        Dim Wms = FirstOf(MapType.WMS)
        Dim Wizard = AtMapPage(New Asistant With {.OwnerTab = Palette}, Wms)
        Dim Tree = Find(Of TreeView)(Wizard, "tvLayersTree")
        Tree.Nodes(0).Nodes(0).Checked = True
        Tree.Nodes(0).Nodes(1).Checked = True
        Find(Of TextBox)(Wizard, "tbMapName").Text = "Two layers"
        Run(Wizard, "btNext2_Click")
        Assert.Equal(DialogResult.OK, Wizard.DialogResult)
        Assert.Equal(Wms.id, Config.ActServiceID)
        Dim Map As WMS = SavedMap(Wms, Config.ActMapID)
        Assert.Equal("Two layers", Map.Name)
        Assert.Equal("EPSG:25830", Map.SRS)
        ' The saved layer list holds three names, while the feature-info list holds only the two
        ' checked layers.
        Assert.Equal({"municipalities", "lakes", "reservoirs"}, Map.Layers.GetNamesAsList)
        Assert.Equal({"municipalities", "lakes"}, Map.Layers.GetNamesAsListForFeatureInfo)
        ' The palette's map combo must now show the new map, its item ending in
        ' "|mapID@serviceID".
        Assert.EndsWith("|" & Config.ActMapID & "@" & Wms.id, Find(Of ComboBox)(Palette, "cbMapas").SelectedItem.ToString)
    End Sub

    <Fact>
    Public Sub WmsWizardRefusesAMapWithoutName()
        Dim Wms = FirstOf(MapType.WMS)
        ' The map count is taken first, to show afterwards that the refused map was not added.
        Dim Count As Integer = Wms.Maps.Count
        Dim Wizard = AtMapPage(New Asistant With {.OwnerTab = Palette}, Wms)
        Find(Of TreeView)(Wizard, "tvLayersTree").Nodes(0).Checked = True
        WithMessages(Sub() Run(Wizard, "btNext2_Click"))
        Assert.True(MessageShown)
        Assert.Equal(DialogResult.None, Wizard.DialogResult)
        Assert.Equal(Count, Wms.Maps.Count)
    End Sub

    <Fact>
    Public Sub WmsEditorPreselectsTheFormatOfTheEditedMap()
        Dim Wms = FirstOf(MapType.WMS)
        Config.ActServiceID = Wms.id
        Config.ActMapID = 1
        Dim Maps As WMSMaps = Wms.Maps
        ' The id returned by Maps.Add opens the editor on a new map whose format is image/jpeg.
        Dim Editor As New MapEditor(Wms.id, Maps.Add("Jpeg", 0, False, "image/jpeg", "EPSG:25830", MapMode.TiledMap))
        Assert.StartsWith("image/jpeg", Find(Of ComboBox)(Editor, "cbImageFormat").SelectedItem.ToString)
    End Sub

    ''' <summary>A WMS whose one layer has no children and no style, and whose one map format is TIFF.</summary>
    Private Const SingleLayerCapabilities As String = "<WMT_MS_Capabilities version=""1.1.1"" xmlns:xlink=""http://www.w3.org/1999/xlink""><Service><Name>OGC:WMS</Name><Title>Single</Title></Service>" &
        "<Capability><Request><GetMap><Format>image/tiff</Format><DCPType><HTTP><Get><OnlineResource xlink:href=""http://127.0.0.1/""/></Get></HTTP></DCPType></GetMap></Request>" &
        "<Layer><Name>single</Name><Title>Single</Title><SRS>EPSG:25830</SRS><BoundingBox SRS=""EPSG:25830"" minx=""500000"" miny=""4700000"" maxx=""560000"" maxy=""4760000""/></Layer></Capability></WMT_MS_Capabilities>"

    <Fact>
    Public Sub WmsWizardAndEditorTakeALayerWithoutStyle_AndRefuseAMapWithoutFormat()
        Using Server As New FixedAnswerServer("text/xml", SingleLayerCapabilities)
            ' Services.Add returns the new service's id, and the service is then looked up by that
            ' id.
            Dim Lone = Config.Services.ItemById(Config.Services.Add("Single", "", Server.Url & "?", "WMS", "1.1.1"))
            Dim Wizard = AtMapPage(New Asistant With {.OwnerTab = Palette}, Lone)
            Dim Tree = Find(Of TreeView)(Wizard, "tvLayersTree")
            ' The layer has no style, yet its node's tag carries "default" as its style.
            Assert.StartsWith("single|default|Single|", Tree.Nodes(0).Tag.ToString)
            ' The only format in the capabilities is TIFF, and the format combo offers none. With
            ' the map named and a layer checked, btNext2 still leaves DialogResult at None.
            Assert.Equal(0, Find(Of ComboBox)(Wizard, "cbImageFormat").Items.Count)
            Tree.Nodes(0).Checked = True
            Find(Of TextBox)(Wizard, "tbMapName").Text = "Tiff"
            WithMessages(Sub() Run(Wizard, "btNext2_Click"))
            Assert.Equal(DialogResult.None, Wizard.DialogResult)

            Dim Maps As WMSMaps = Lone.Maps
            Dim Editor As New MapEditor(Lone.id, Maps.Add("Tiff", 0, False, "image/tiff", "EPSG:25830", MapMode.TiledMap))
            Find(Of TreeView)(Editor, "tvLayersTree").Nodes(0).Checked = True
            ' The flag is reset so the next assertion shows the editor's own message.
            MessageShown = False
            WithMessages(Sub() Run(Editor, "btNext2_Click"))
            Assert.True(MessageShown)
            Assert.Equal(DialogResult.None, Editor.DialogResult)
        End Using
    End Sub

    <Fact>
    Public Sub WmtsWizardSavesTheChosenLayerAndMatrixSetAsTheActiveMap()
        Dim Wmts = FirstOf(MapType.WMTS)
        Dim Wizard = AtMapPage(New WMTSAsistant With {.OwnerTab = Palette}, Wmts)
        Dim Sets = Find(Of ComboBox)(Wizard, "cbSRS")
        Sets.SelectedIndex = Sets.Items.Count - 1
        Run(Wizard, "btNext2_Click")
        Assert.Equal(DialogResult.OK, Wizard.DialogResult)
        Dim Map As WMTS = SavedMap(Wmts, Config.ActMapID)
        ' The map's SRS holds the "matrix" column of the row chosen in the set combo.
        Assert.Equal({"demo", "demo", "image/png", CStr(CType(Sets.SelectedItem, DataRowView)("matrix"))}, {Map.Name, Map.LayerName, Map.ImageFormat, Map.SRS})
        Assert.Equal(Wmts.id, Config.ActServiceID)
    End Sub

    <Fact>
    Public Sub WmtsEditorSavesTheNewMatrixSet()
        Dim Wmts = FirstOf(MapType.WMTS)
        Dim Map As WMTS = Wmts.Maps.Item(1)
        Dim Editor As New WMTSMapEditor(Wmts.id, Map.id)
        Dim Sets = Find(Of ComboBox)(Editor, "cbSRS")
        ' Any set other than the map's current one is chosen, so a saved change is visible.
        Sets.SelectedItem = Sets.Items.Cast(Of String).First(Function(s) s <> Map.SRS)
        Run(Editor, "btNext2_Click")
        Assert.Equal(DialogResult.OK, Editor.DialogResult)
        Assert.Equal(Sets.SelectedItem, SavedMap(Wmts, Map.id).SRS)
    End Sub

    <Fact>
    Public Sub WmtsEditorRefusesALockedMap()
        Dim Wmts = FirstOf(MapType.WMTS)
        Wmts.Maps.Item(1).Locked = True
        Dim Editor As WMTSMapEditor = Nothing
        ' Built inside WithMessages because the locked map raises a message while the editor is
        ' being constructed.
        WithMessages(Sub() Editor = New WMTSMapEditor(Wmts.id, Wmts.Maps.Item(1).id))
        Assert.True(MessageShown)
        Assert.False(Find(Of Button)(Editor, "btNext2").Enabled)
    End Sub
End Class
