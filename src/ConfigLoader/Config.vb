Imports System.Xml

''' <summary>
''' The shared settings and state of the plug-in. The settings come from config/config.xml beside
''' the dll; Save writes back the values the user changes there.
''' </summary>
Public NotInheritable Class Config
    Private Shared pDoc As XmlDocument
    Private Shared pIsConfigLoaded As Boolean = False

    Public Shared AppName As String
    Public Shared Lang As Internationalization.Language
    Public Shared HelpURL As String
    Public Shared AboutURL As String
    Public Shared IdentificationsConfigURL As String
    Public Shared ElevationServiceURL As String
    Public Shared Services As OGCMaps.Services
    Public Shared Searches As DynamicSearches.Searches
    Public Shared ActServiceID As Integer
    Public Shared ActMapID As Integer
    Public Shared AutoRequest As Boolean
    Public Shared MostrarToolbar As Boolean
    ''' <summary>
    ''' The IMAGEFRAME system variable: 0, 1 or 2.
    ''' </summary>
    Public Shared IMAGEFRAME As Integer
    ''' <summary>
    ''' The scales a request snaps to, in ascending order.
    ''' </summary>
    Public Shared Scales() As Long
    Public Shared UseProxy As Boolean
    Public Shared ProxyServer As String
    Public Shared ProxyPort As String
    Public Shared ProxyUser As String
    Public Shared ProxyPwd As String
    Public Shared hiddenfields As XmlNode
    Public Shared renamedfields As XmlNode
    Public Shared WMSConnections As New OGCConnections.WMSConnections
    Public Shared WMTSConnections As New OGCConnections.WMTSConnections

    Public Shared ReadOnly Property IsConfigLoaded As Boolean
        Get
            Return pIsConfigLoaded
        End Get
    End Property

    ''' <summary>
    ''' The dll's folder, ending in a separator.
    ''' </summary>
    Public Shared Function getMyPath() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & IO.Path.DirectorySeparatorChar
    End Function

    Private Shared Function getFileName() As String
        Return getMyPath() & "config" & IO.Path.DirectorySeparatorChar & "config.xml"
    End Function

    ''' <summary>
    ''' A local path in the settings is taken from the dll's folder.
    ''' </summary>
    Private Shared Function FromMyPath(Path As String) As String
        If Path = "" Or Path.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) Or IO.Path.IsPathRooted(Path) Then Return Path
        Return getMyPath() & Path
    End Function

    Private Shared Function Value(Name As String) As String
        Return pDoc.SelectSingleNode("/config/" & Name).InnerText
    End Function

    Public Shared Sub LoadConfig()
        pDoc = New XmlDocument
        pDoc.Load(getFileName())
        AppName = Value("AppName")
        Lang = New Internationalization.Language(Value("Language"))
        HelpURL = Value("HelpURL")
        AboutURL = Value("AboutURL")
        IdentificationsConfigURL = FromMyPath(Value("IdentificationsConfigURL"))
        ElevationServiceURL = Value("ElevationServiceURL")
        ActServiceID = CInt(Value("ActServiceID"))
        ActMapID = CInt(Value("ActMapID"))
        AutoRequest = CBool(Value("AutoRequest"))
        MostrarToolbar = CBool(Value("MostrarToolbar"))
        IMAGEFRAME = CInt(Value("IMAGEFRAME"))
        Scales = Value("Scales").Split(";"c).Select(Function(s) CLng(s)).ToArray
        UseProxy = CBool(Value("UseProxy"))
        ProxyServer = Value("ProxyServer")
        ProxyPort = Value("ProxyPort")
        ProxyUser = Value("ProxyUser")
        ProxyPwd = Security.psDecrypt(Value("ProxyPwd"))
        hiddenfields = pDoc.SelectSingleNode("/config/hiddenfields")
        renamedfields = pDoc.SelectSingleNode("/config/renamedfields")
        Searches = New DynamicSearches.Searches(FromMyPath(Value("SearchesPath")))
        LoadServices()
        pIsConfigLoaded = True
    End Sub

    Public Shared Sub LoadServices()
        Services = OGCMaps.Services.Load(Lang, AppName)
    End Sub

    Public Shared Sub Save()
        pDoc.SelectSingleNode("/config/Language").InnerText = ActLang
        pDoc.SelectSingleNode("/config/ActServiceID").InnerText = ActServiceID
        pDoc.SelectSingleNode("/config/ActMapID").InnerText = ActMapID
        pDoc.SelectSingleNode("/config/AutoRequest").InnerText = AutoRequest
        pDoc.SelectSingleNode("/config/MostrarToolbar").InnerText = MostrarToolbar
        pDoc.SelectSingleNode("/config/IMAGEFRAME").InnerText = IMAGEFRAME
        pDoc.SelectSingleNode("/config/UseProxy").InnerText = UseProxy
        pDoc.SelectSingleNode("/config/ProxyServer").InnerText = ProxyServer
        pDoc.SelectSingleNode("/config/ProxyPort").InnerText = ProxyPort
        pDoc.SelectSingleNode("/config/ProxyUser").InnerText = ProxyUser
        pDoc.SelectSingleNode("/config/ProxyPwd").InnerText = Security.psEncrypt(ProxyPwd)
        pDoc.Save(getFileName())
    End Sub

    Public Shared ReadOnly Property ActLang As String
        Get
            Return Lang.LanguageCode
        End Get
    End Property

    Public Shared ReadOnly Property ActMap As OGCMaps.IMap
        Get
            Return Services.ItemById(ActServiceID).Maps.ItemById(ActMapID)
        End Get
    End Property

    ''' <summary>
    ''' The number of the active map's SRS ("EPSG:25830" gives 25830); for a WMTS map, of its tile
    ''' source's SRS.
    ''' </summary>
    Public Shared ReadOnly Property ActSRID As Integer
        Get
            Dim SRS As String = ActMap.SRS
            If TypeOf ActMap Is OGCMaps.WMTS Then SRS = CType(ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
            Return CInt(SRS.Substring(SRS.LastIndexOf(":") + 1))
        End Get
    End Property

    ''' <summary>
    ''' The folder for downloads, ending in a separator.
    ''' </summary>
    Public Shared ReadOnly Property TempPath As String
        Get
            Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath, AppName) & IO.Path.DirectorySeparatorChar
            IO.Directory.CreateDirectory(Folder)
            Return Folder
        End Get
    End Property

    ''' <summary>
    ''' Deletes the active map's tile folder, TempPath &amp; "&lt;service id&gt;_&lt;map id&gt;", where
    ''' the map getter keeps its tiles.
    ''' </summary>
    Public Shared Sub clearCurrentMapCache()
        Dim Folder As String = TempPath & ActServiceID & "_" & ActMapID
        If IO.Directory.Exists(Folder) Then IO.Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' The service's OgcConnection (WMS) or WMTSServiceInfo (WMTS), made once for the session. It
    ''' goes through the proxy only when the proxy is on and the service uses it.
    ''' </summary>
    Public Shared Function getConnection(ServiceID As Integer, MapType As OGCMaps.MapType) As Object
        Dim Srv As OGCMaps.Service = Services.ItemById(ServiceID)
        Dim Proxy As OgcConnector.ProxySettings = Nothing
        If UseProxy And Srv.UseProxy Then
            Proxy = New OgcConnector.ProxySettings With {.Enable = True, .Server = ProxyServer, .Port = ProxyPort, .User = ProxyUser, .Pass = ProxyPwd, .BypassList = Services.getProxyBypassList}
        End If
        If MapType = OGCMaps.MapType.WMTS Then Return WMTSConnections.getConnectionByURL(Srv.URL, True, Proxy)
        Return WMSConnections.getConnectionByURL(Srv.URL, True, Proxy)
    End Function

    ''' <summary>
    ''' The active map's service box in ActSRID: the WMS capabilities' box, the WMTS layer's box in
    ''' its tile matrix set, or the whole Web Mercator square for TMS/OSM.
    ''' </summary>
    Public Shared Function getServiceBox() As OGCConnections.BoundingBox
        Dim Srv As OGCMaps.Service = Services.ItemById(ActServiceID)
        Select Case Srv.Type
            Case OGCMaps.MapType.WMS
                Dim Conn As OgcConnector.OgcConnection = getConnection(ActServiceID, OGCMaps.MapType.WMS)
                Return WMSConnections.getBoundingBoxByURL(Conn.Url, CStr(ActSRID), Nothing)
            Case OGCMaps.MapType.WMTS
                Dim Conn As OGCConnections.WMTSServiceInfo = getConnection(ActServiceID, OGCMaps.MapType.WMTS)
                Return WMTSConnections.getBoundingBoxByURL(Conn.URL, CType(ActMap, OGCMaps.WMTS).LayerName, ActMap.SRS, Nothing)
            Case Else
                Const MercatorHalf As Double = 20037508.342789244
                Return New OGCConnections.BoundingBox(-MercatorHalf, -MercatorHalf, MercatorHalf, MercatorHalf)
        End Select
    End Function
End Class
