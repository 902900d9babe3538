' Keeps the list of map services the program knows, stored in Services.xml in a services folder
' beside the assembly. Load builds the list in two passes. It first reads services from the
' location named by the root element's WebSource attribute and marks them not local. It then reads
' the local file's own entries and marks them local, and each service loads its maps before it is
' added. Add rejects a duplicate id or URL and, unless Load is running, rewrites the file through
' Save, which writes only local services. The shared loading flag and the shared WebSource value
' link these steps across every instance.
Imports System.Xml
Imports System.IO
Imports System.Xml.XPath
Public Class Services
    ''' <summary>
    ''' Used as the title of the duplicate-entry message boxes in Add and passed to every service
    ''' created by Add.
    ''' </summary>
    Private pAppName As String
    ''' <summary>
    ''' Supplies the translated duplicate-entry texts in Add and is passed to every service created
    ''' by Add.
    ''' </summary>
    Private pLang As Internationalization.Language
    ''' <summary>
    ''' VB Collection of Service objects, so every index taken by Item and Delete starts at 1.
    ''' </summary>
    Private pServices As New Collection
    ''' <summary>
    ''' Shared, so it spans every instance. While True, Add only stores a service and skips Save,
    ''' which keeps Load from rewriting the file it is still reading.
    ''' </summary>
    Private Shared loading As Boolean = False
    ''' <summary>
    ''' Shared location taken from the root element of the local file and kept so Save writes the
    ''' same WebSource attribute back. A later file without the attribute leaves the old value in
    ''' place.
    ''' </summary>
    Private Shared WebSource As String = String.Empty

    Public Sub SetAppName(AppName As String)
        pAppName = AppName
    End Sub

    Public Sub SetLang(Lang As Internationalization.Language)
        pLang = Lang
    End Sub


    ''' <summary>
    ''' Cuts the file name after the last path separator and keeps the separator, so "/app/lib.dll"
    ''' gives "/app/".
    ''' </summary>
    Private Shared Function getMyPath() As String
        Return Reflection.Assembly.GetExecutingAssembly.Location.Substring(0, Reflection.Assembly.GetExecutingAssembly.Location.Length - Reflection.Assembly.GetExecutingAssembly.Location.Split(IO.Path.DirectorySeparatorChar)(Reflection.Assembly.GetExecutingAssembly.Location.Split(IO.Path.DirectorySeparatorChar).GetUpperBound(0)).Length)
    End Function

    Private Shared Function getFileName() As String
        ' The config file sits in a services subfolder next to the assembly, so with a '/'
        ' separator a path of "/app/" gives "/app/services/Services.xml".
        Return getMyPath() & "services" & IO.Path.DirectorySeparatorChar & "Services.xml"
    End Function

    Public Shared ReadOnly Property GetConfigFile As String
        Get
            Return getFileName()
        End Get
    End Property

    Public Shared Function Load(Lang As Internationalization.Language, AppName As String) As Services
        ' Sets the process-wide TLS choice to 1.1 or 1.2 before any remote WebSource is fetched,
        ' so it also applies to every later ServicePointManager-based connection in the process.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        ' Must be set before the first Add so that no Save runs while the file is being read.
        loading = True
        Dim Svcs As New Services
        Svcs.SetLang(Lang)
        Svcs.SetAppName(AppName)
        Dim strFileName As String = getFileName()
        Try
            Dim myXPDoc As XPathDocument = GenericFunctions.LoadXML(strFileName)
            Dim nav As XPathNavigator = myXPDoc.CreateNavigator()
            ' Moves to the document's root element, where the optional WebSource attribute lives.
            nav.MoveToChild(XPathNodeType.Element)
            Dim ws As String = nav.GetAttribute("WebSource", String.Empty)
            If Not String.IsNullOrEmpty(ws) Then
                WebSource = ws
                ' Remote services go in first, flagged not local, so when ids or URLs clash the
                ' local entry is the one Add rejects. Failures on this pass are shown but not
                ' thrown.
                LoadServicesFromXML(Svcs, nav.GetAttribute("WebSource", String.Empty), Lang, AppName, False)
            End If

            nav.MoveToRoot()
            ' The same document is read again from the root with Local True, and any error here
            ' propagates to the Catch below.
            LoadServicesFromXML(Svcs, myXPDoc, Lang, AppName, True)
            loading = False
            Return Svcs
        Catch ex As Exception
            MsgBox("Error loading the file: " & strFileName & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.ApplicationModal, "Loading Error")
            ' Resets the flag before rethrowing so that a later Add still saves.
            loading = False
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Loads a document from a location. A remote failure only shows a message, using a fixed text
    ''' when the message contains "(404)" after its first character. A local failure is shown and
    ''' rethrown.
    ''' </summary>
    Private Shared Sub LoadServicesFromXML(Svcs As Services, strFilename As String, Lang As Internationalization.Language, AppName As String, Local As Boolean)
        Try
            Dim myXPDoc As XPathDocument = GenericFunctions.LoadXML(strFilename)
            LoadServicesFromXML(Svcs, myXPDoc, Lang, AppName, Local)
        Catch ex As Exception
            If Not Local Then
                If (ex.Message.IndexOf("(404)") > 0) Then
                    MsgBox("NO SE PUDO RECUPERAR EL WEBSOURCE")
                Else
                    MsgBox(ex.Message)
                End If
            Else
                MsgBox("Error loading the file: " & strFilename & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.ApplicationModal, "Loading Error")
                Throw ex
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Service per /Services/Service element. The Name, Abstract, URL, Version and Type
    ''' children are required, because SelectSingleNode returns Nothing for a missing one and
    ''' reading its Value then throws. OverrideUrl is optional.
    ''' </summary>
    Private Shared Sub LoadServicesFromXML(Svcs As Services, XPDoc As XPathDocument, Lang As Internationalization.Language, AppName As String, Local As Boolean)
        Dim navXPath As XPathNavigator = XPDoc.CreateNavigator()
        navXPath.MoveToRoot()

        Dim node As XPathNodeIterator = navXPath.Select("/Services/Service")
        While node.MoveNext()
            Dim tipemapa As String = node.Current.SelectSingleNode("Type").Value
            ' Drops a prefix up to the first colon, so "ogc:WMTS" becomes "WMTS". A colon at index
            ' 0 is kept, because IndexOf must return more than 0.
            If tipemapa.IndexOf(":") > 0 Then tipemapa = tipemapa.Substring(tipemapa.IndexOf(":") + 1)
            ' Matching is case-insensitive, and any other text, "WMS" included, falls back to WMS.
            Dim ServiceType As MapType = MapType.WMS
            If tipemapa.Equals("TMS", StringComparison.InvariantCultureIgnoreCase) Then
                ServiceType = MapType.TMS
            ElseIf tipemapa.Equals("OSM", StringComparison.InvariantCultureIgnoreCase) Then
                ServiceType = MapType.OSM
            ElseIf tipemapa.Equals("WMTS", StringComparison.InvariantCultureIgnoreCase) Then
                ServiceType = MapType.WMTS
            End If

            ' The id attribute goes through GenericFunctions.PunComa and then CInt. The element's
            ' own WebSource attribute is passed as read, which is empty when the attribute is
            ' absent.
            Dim Service As New Service(CInt(GenericFunctions.PunComa(node.Current.GetAttribute("id", String.Empty))), Local, node.Current.GetAttribute("WebSource", String.Empty), Lang, AppName, ServiceType)
            ' Only the exact text "1" turns the proxy on; an absent attribute or any other value
            ' means off.
            Service.UseProxy = node.Current.GetAttribute("useproxy", String.Empty) = "1"
            Service.Name = node.Current.SelectSingleNode("Name").Value
            Service.Abstract = node.Current.SelectSingleNode("Abstract").Value
            Service.URL = node.Current.SelectSingleNode("URL").Value
            Service.Version = node.Current.SelectSingleNode("Version").Value
            If Not IsNothing(node.Current.SelectSingleNode("OverrideUrl")) Then Service.OverrideURL = node.Current.SelectSingleNode("OverrideUrl").Value
            ' Maps are loaded before Add runs, so a service that Add then rejects has still read
            ' its maps.
            Service.Maps.Load()
            Svcs.Add(Service)
        End While
    End Sub

    ''' <summary>
    ''' Rebuilds the whole file from scratch: the shared WebSource goes on the root, followed by one
    ''' element per local service. Services that came from the WebSource are left out, so they are
    ''' never copied into the local file.
    ''' </summary>
    Public Sub Save()
        Dim strFilename As String = getFileName()
        Try
            Dim XmlDoc As New XmlDocument
            Dim Root As XmlNode
            Root = XmlDoc.CreateElement("Services")

            If Not String.IsNullOrEmpty(WebSource) Then
                Dim AttWebSource As XmlAttribute = XmlDoc.CreateAttribute("WebSource")
                AttWebSource.Value = WebSource
                Root.Attributes.Append(AttWebSource)
            End If

            XmlDoc.AppendChild(Root)

            For lngLoop As Integer = 1 To Count
                Dim Service As Service = Item(lngLoop)
                If Service.Local Then
                    Dim NodService As XmlNode = XmlDoc.CreateElement("Service")
                    Dim AttID As XmlAttribute = XmlDoc.CreateAttribute("id")
                    Dim AttUseProxy As XmlAttribute = XmlDoc.CreateAttribute("useproxy")
                    AttID.Value = Service.id
                    If Service.UseProxy Then AttUseProxy.Value = "1" Else AttUseProxy.Value = "0"
                    NodService.Attributes.Append(AttID)
                    NodService.Attributes.Append(AttUseProxy)
                    If Service.WebSource <> "" Then
                        Dim AttWebSource As XmlAttribute = XmlDoc.CreateAttribute("WebSource")
                        AttWebSource.Value = Service.WebSource
                        NodService.Attributes.Append(AttWebSource)
                    End If

                    AddChild(XmlDoc, NodService, "Name", Service.Name)
                    AddChild(XmlDoc, NodService, "Abstract", Service.Abstract)
                    AddChild(XmlDoc, NodService, "URL", Service.URL)
                    ' Type is written by enum name, which the case-insensitive match in
                    ' LoadServicesFromXML reads back.
                    AddChild(XmlDoc, NodService, "Type", Service.Type.ToString)
                    AddChild(XmlDoc, NodService, "Version", Service.Version)
                    If Not String.IsNullOrEmpty(Service.OverrideURL) Then AddChild(XmlDoc, NodService, "OverrideUrl", Service.OverrideURL)

                    Root.AppendChild(NodService)
                End If
            Next
            XmlDoc.Save(getFileName)
        Catch ex As Exception
            MsgBox("Error saving the file: " & strFilename & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.ApplicationModal, "Saving Error")
            ' Resets the shared loading flag before rethrowing, as Load does.
            loading = False
            Throw ex
        End Try
    End Sub

    Private Sub AddChild(XMLDoc As XmlDocument, Parent As XmlNode, Name As String, Value As String)
        Dim Node As XmlNode = XMLDoc.CreateElement(Name)
        Node.InnerText = Value
        Parent.AppendChild(Node)
    End Sub

    ''' <summary>
    ''' Creates a local service whose id is one above the highest id in the list: 1 when the list is
    ''' empty, 4 when the ids are 1 and 3. It then hands the service to Add(Service), which saves it
    ''' unless Load is running.
    ''' </summary>
    Public Function Add(Name As String, [Abstract] As String, URL As String, Type As String, Version As String) As Integer
        Dim intID As Integer = 0

        Dim Svc As Service
        For Each Svc In pServices
            If Svc.id > intID Then intID = Svc.id
        Next

        Dim ServiceType As MapType = MapType.WMS
        ' This Select is case-sensitive and only chooses the type passed to the constructor. The
        ' Enum.Parse below sets Type again and throws ArgumentException for a name that is not a
        ' member of that enum.
        Select Case Type
            Case "WMTS"
                ServiceType = MapType.WMTS
            Case "OSM"
                ServiceType = MapType.OSM
            Case "TMS"
                ServiceType = MapType.TMS
        End Select

        Dim Service As New Service(intID + 1, True, "", pLang, pAppName, ServiceType)
        Service.Name = Name
        Service.Abstract = [Abstract]
        Service.URL = URL
        Service.Type = [Enum].Parse(Service.Type.GetType, Type)
        Service.Version = Version
        Service.Maps.Load()
        Add(Service)
        Return Service.id
    End Function

    ''' <summary>
    ''' Rejects a service whose id equals that of a listed service, or whose URL matches one exactly
    ''' (case-sensitive here, unlike ItemByURL). It shows a translated message with "*" replaced by
    ''' the clashing value and returns without adding. Otherwise the service is stored and, unless
    ''' Load is running, the file is saved at once.
    ''' </summary>
    Public Sub Add(Service As Service)
        Dim Svc As Service
        For Each Svc In pServices
            If Svc.id = Service.id Then
                MsgBox(pLang.getText4Key("services.ERROR.IDExists").Replace("*", Service.id), MsgBoxStyle.ApplicationModal, pAppName)
                Return
            ElseIf Svc.URL = Service.URL Then
                MsgBox(pLang.getText4Key("services.ERROR.URLExists").Replace("*", Service.URL), MsgBoxStyle.ApplicationModal, pAppName)
                Return
            End If
        Next

        pServices.Add(Service)
        If Not loading Then Save()
    End Sub

    Public Function Item(Index As Integer) As Service
        Return pServices.Item(Index)
    End Function

    ''' <summary>
    ''' Linear scan that returns Nothing when no service has that id.
    ''' </summary>
    Public Function ItemById(ID As Integer) As Service
        For lngLoop = 1 To Count
            Dim Service As Service = Item(lngLoop)
            If Service.id = ID Then Return Item(lngLoop)
        Next
        Return Nothing
    End Function

    Public Function ItemByURL(URL As String) As Service
        For lngLoop = 1 To Count
            Dim Service As Service = Item(lngLoop)
            ' The URL comparison ignores case; the first match wins, and Nothing means no match.
            If Service.URL.Equals(URL, StringComparison.InvariantCultureIgnoreCase) Then Return Item(lngLoop)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Removes by 1-based position, not by id, and saves right away.
    ''' </summary>
    Public Sub Delete(Index As Integer)
        pServices.Remove(Index)
        Save()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return pServices.Count
        End Get
    End Property

    ''' <summary>
    ''' Builds one row per service in list order, with the Maps column holding each service's map
    ''' count. The single Row array is reused for every row because Rows.Add copies its values into
    ''' a new DataRow.
    ''' </summary>
    Public Function GetAsDataSet() As DataSet
        Dim DS As New DataSet()
        Dim DT As DataTable = DS.Tables.Add("Services")

        Dim Row(6) As String

        DT.Columns.Add("id")
        DT.Columns.Add("Name")
        DT.Columns.Add("Abstract")
        DT.Columns.Add("URL")
        DT.Columns.Add("Type")
        DT.Columns.Add("Version")
        DT.Columns.Add("Maps")
        For lngLoop = 1 To Count
            Dim Service As Service = Item(lngLoop)
            Row(0) = Service.id
            Row(1) = Service.Name
            Row(2) = Service.Abstract
            Row(3) = Service.URL
            Row(4) = Service.Type
            Row(5) = Service.Version
            Row(6) = Service.Maps.Count
            DT.Rows.Add(Row)
        Next

        Return DS
    End Function

    ''' <summary>
    ''' Merges every service's map table into one. With no services it returns an empty table whose
    ''' six columns match the map tables. Otherwise it clones the schema from the first service's
    ''' map DataSet.
    ''' </summary>
    Public Function getAllMapsAsDataSet() As DataSet
        If Count = 0 Then
            Dim DS As New DataSet()
            Dim DT As DataTable = DS.Tables.Add("Services")

            DT.Columns.Add("id")
            DT.Columns.Add("Name")
            DT.Columns.Add("Transparent")
            DT.Columns.Add("ImageFormat")
            DT.Columns.Add("SRS")
            DT.Columns.Add("Layers")
            Return DS
        Else
            Dim NewDS As DataSet = Nothing
            Dim Row() As String
            For lngLoop = 1 To Count
                Dim ActualDS As DataSet = Item(lngLoop).Maps.GetAsDataSet
                If IsNothing(NewDS) Then NewDS = ActualDS.Clone
                ' Row is resized to each service's column count before that service's rows are
                ' copied.
                ReDim Preserve Row(ActualDS.Tables(0).Columns.Count - 1)
                For Each AcRow As DataRow In ActualDS.Tables(0).Rows
                    For lngColLoop = 0 To ActualDS.Tables(0).Columns.Count - 1
                        Row(lngColLoop) = AcRow.Item(lngColLoop)
                    Next
                    NewDS.Tables(0).Rows.Add(Row)
                    ' Appends "@" and the owning service id to each copied id, so map 3 of service
                    ' 7 becomes "3@7" and ids from different services stay apart.
                    NewDS.Tables(0).Rows(NewDS.Tables(0).Rows.Count - 1).Item("id") = NewDS.Tables(0).Rows(NewDS.Tables(0).Rows.Count - 1).Item("id") & "@" & Item(lngLoop).id
                Next
            Next
            Return NewDS
        End If
    End Function

    Public Function getProxyBypassList() As String
        Dim BypassString As String = ""
        For lngLoop = 1 To Count
            If Not Item(lngLoop).UseProxy Then
                Dim spl() As String = Item(lngLoop).URL.Split("/")
                BypassString &= ";" & spl(0) & "//" & spl(2)
            End If
        Next
        ' Drops the ';' added before the first entry. An empty result means there are no services
        ' or all of them use the proxy.
        If BypassString <> "" Then BypassString = BypassString.Substring(1)
        Return BypassString
    End Function

End Class
