' Holds the WMS maps of one service and keeps the locally defined ones in Service_<id>_Maps.xml in
' the services folder beside the assembly. Load first reads maps from the service's WebSource,
' negating each id and marking it locked, then reads the local file if it exists. A positive id
' marks a local map, and Save writes only those, so remote maps are never copied into the local
' file. Add rejects duplicates and saves at once unless Load is running, which an instance-level
' loading flag tracks.
Imports System.Reflection
Imports System.IO
Imports System.Xml
Imports System.Xml.XPath

Public Class WMSMaps
    Implements OGCMaps.IMaps

    Dim pAppName As String
    Dim pLang As Internationalization.Language
    Dim pMaps As New Collection
    ''' <summary>
    ''' Per instance, unlike the shared flag in Services. It is True only during Load, so Add stores
    ''' maps there without saving.
    ''' </summary>
    Dim loading As Boolean = False
    Dim pService As Service

    Public Sub New(Service As Service, Lang As Internationalization.Language, AppName As String)
        pAppName = AppName
        SetLang(Lang)
        pService = Service
    End Sub

    Public Sub SetLang(Lang As Internationalization.Language) Implements OGCMaps.IMaps.SetLang
        pLang = Lang
    End Sub


    Private Function getMyPath() As String
        Return Assembly.GetExecutingAssembly.Location.Substring(0, Assembly.GetExecutingAssembly.Location.Length - Assembly.GetExecutingAssembly.Location.Split(IO.Path.DirectorySeparatorChar)(Assembly.GetExecutingAssembly.Location.Split(IO.Path.DirectorySeparatorChar).GetUpperBound(0)).Length)
    End Function

    Private Function getFileName() As String
        ' The file name carries the service id, so service 7 reads and writes Service_7_Maps.xml.
        Return getMyPath() & "services" & IO.Path.DirectorySeparatorChar & "Service_" & pService.id & "_Maps.xml"
    End Function

    Public Sub Load() Implements OGCMaps.IMaps.Load
        loading = True
        ' Remote maps load first, and errors there are only shown, so a failed WebSource still
        ' lets local maps load.
        If pService.WebSource <> "" Then LoadMapsFromXML(pService.WebSource, False)

        Dim strConfPath As String
        strConfPath = getFileName()
        ' A missing local file is not an error; the list then holds only remote maps, or none.
        If File.Exists(strConfPath) Then LoadMapsFromXML(strConfPath, True)
        loading = False
    End Sub

    Private Sub LoadMapsFromXML(strFilename As String, Local As Boolean)
        Try
            Dim myXPDoc As XPathDocument = GenericFunctions.LoadXML(strFilename)
            Dim navXPath As XPathNavigator = myXPDoc.CreateNavigator
            navXPath.MoveToRoot()
            Dim node As XPathNodeIterator = navXPath.Select("/Maps/Map")
            While node.MoveNext
                Dim NewWMS As New WMS(pService)
                ' An id that is missing or not numeric reads as 0 through PunComa.
                NewWMS.id = PunComa(node.Current.GetAttribute("id", String.Empty))
                ' Negating remote ids keeps them apart from local ones: remote map 5 becomes -5
                ' and cannot collide with local map 5.
                If Not Local Then NewWMS.id = NewWMS.id * -1
                ' Remote maps are always locked; local ones only when the locked attribute is
                ' exactly "1".
                If Not Local Or node.Current.GetAttribute("locked", String.Empty) = "1" Then
                    NewWMS.Locked = True
                Else
                    NewWMS.Locked = False
                End If
                ' The Name, WMS, Transparent, ImageFormat, SRS and Mode children are required, as
                ' are each layer's five children. A missing one makes SelectSingleNode return
                ' Nothing, and reading its Value throws into the Catch below.
                NewWMS.Name = node.Current.SelectSingleNode("Name").Value
                NewWMS.WMSNumber = PunComa(node.Current.SelectSingleNode("WMS").Value)
                NewWMS.Transparent = node.Current.SelectSingleNode("Transparent").Value
                NewWMS.ImageFormat = node.Current.SelectSingleNode("ImageFormat").Value
                NewWMS.SRS = node.Current.SelectSingleNode("SRS").Value
                NewWMS.MapMode = PunComa(node.Current.SelectSingleNode("Mode").Value)
                Dim subnode As XPathNodeIterator = node.Current.Select("./Layers/Layer")
                While subnode.MoveNext
                    Dim newLayer As New Layer
                    newLayer.Name = subnode.Current.SelectSingleNode("Name").Value
                    newLayer.Title = subnode.Current.SelectSingleNode("Title").Value
                    newLayer.StyleName = subnode.Current.SelectSingleNode("StyleName").Value
                    newLayer.LegendURL = subnode.Current.SelectSingleNode("LegendURL").Value
                    newLayer.Queryable = subnode.Current.SelectSingleNode("Queryable").Value

                    NewWMS.Layers.Add(newLayer, True)
                End While
                ' Goes through the duplicate check, so a local map with the same Name and WMS
                ' number as a remote one is rejected with a message.
                Add(NewWMS)
            End While
        Catch ex As Exception
            ' Remote errors are shown and swallowed, with a fixed text for a "(404)" message.
            ' Local errors reset loading and are rethrown.
            If Not Local Then
                If (ex.Message.IndexOf("(404)") > 0) Then
                    MsgBox("NO SE PUDO RECUPERAR EL WEBSOURCE")
                Else
                    MsgBox(ex.Message)
                End If
            Else
                MsgBox("Error loading the file: " & strFilename & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.ApplicationModal, "Loading Error")
                loading = False
                Throw ex
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for empty or non-numeric text. The CDbl comparison tells whether the current
    ''' culture reads ',' as the decimal mark, and the text is rewritten to that mark before the
    ''' implicit conversion to Double. As a result, "2.5" and "2,5" both give 2.5.
    ''' </summary>
    Private Function PunComa(TexNumero As String) As Double
        If TexNumero = "" Or Not IsNumeric(TexNumero) Then : Return 0
        ElseIf TexNumero.IndexOf(".") >= 0 Then
            If CDbl("1.1") > CDbl("1,1") Then Return TexNumero.Replace(".", ",") Else Return TexNumero
        Else
            If CDbl("1.1") > CDbl("1,1") Then Return TexNumero Else Return TexNumero.Replace(",", ".")
        End If
    End Function

    ''' <summary>
    ''' Rewrites the whole file, writing only maps whose id is above 0. That leaves out remote maps,
    ''' whose ids are negative, and any map whose id read as 0.
    ''' </summary>
    Public Sub Save() Implements OGCMaps.IMaps.Save
        Dim strFilename As String = getFileName()
        Try
            Dim XmlDoc As New XmlDocument
            Dim Root As XmlNode
            Root = XmlDoc.CreateElement("Maps")
            XmlDoc.AppendChild(Root)
            For lngLoop As Integer = 1 To Count
                Dim Map As WMS = Item(lngLoop)
                If Map.id > 0 Then
                    Dim NodMap As XmlNode = XmlDoc.CreateElement("Map")
                    Dim AttID As XmlAttribute = XmlDoc.CreateAttribute("id")
                    AttID.Value = Map.id
                    NodMap.Attributes.Append(AttID)
                    Dim AttLocked As XmlAttribute = XmlDoc.CreateAttribute("locked")
                    ' Locked is written as 1 or 0, matching the "1" test in LoadMapsFromXML.
                    If Map.Locked Then AttLocked.Value = 1 Else AttLocked.Value = 0
                    NodMap.Attributes.Append(AttLocked)
                    AddChild(XmlDoc, NodMap, "Name", Map.Name)
                    AddChild(XmlDoc, NodMap, "WMS", Map.WMSNumber)
                    AddChild(XmlDoc, NodMap, "Transparent", Map.Transparent)
                    AddChild(XmlDoc, NodMap, "ImageFormat", Map.ImageFormat)
                    AddChild(XmlDoc, NodMap, "SRS", Map.SRS)
                    AddChild(XmlDoc, NodMap, "Mode", Map.MapMode)

                    Dim ColLayers As XmlNode = XmlDoc.CreateElement("Layers")
                    For lngColLoop As Integer = 1 To Map.Layers.Count
                        Dim Layer As Layer = Map.Layers.Item(lngColLoop)
                        Dim NodLayer As XmlNode = XmlDoc.CreateElement("Layer")
                        AddChild(XmlDoc, NodLayer, "Name", Layer.Name)
                        AddChild(XmlDoc, NodLayer, "Title", Layer.Title)
                        AddChild(XmlDoc, NodLayer, "StyleName", Layer.StyleName)
                        AddChild(XmlDoc, NodLayer, "LegendURL", Layer.LegendURL)
                        AddChild(XmlDoc, NodLayer, "Queryable", Layer.Queryable)
                        ColLayers.AppendChild(NodLayer)
                    Next
                    NodMap.AppendChild(ColLayers)
                    Root.AppendChild(NodMap)
                End If
            Next
            XmlDoc.Save(getFileName)
        Catch ex As Exception
            MsgBox("Error saving the file: " & strFilename & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.ApplicationModal, "Saving Error")
            loading = False
            Throw ex
        End Try
    End Sub

    Private Sub AddChild(XMLDoc As XmlDocument, Parent As XmlNode, Name As String, Value As String)
        Dim Node As XmlNode = XMLDoc.CreateElement(Name)
        Node.InnerText = Value
        Parent.AppendChild(Node)
    End Sub

    Public ReadOnly Property GetConfigFile As String Implements OGCMaps.IMaps.GetConfigFile
        Get
            Return getFileName()
        End Get
    End Property

    ''' <summary>
    ''' A new map gets one above the highest id in the list, and negative remote ids never raise
    ''' that maximum. Ids -2, -1 and 3 give 4, and a list holding only remote maps gives 1. The new
    ''' map's layer list starts empty.
    ''' </summary>
    Public Function Add(Name As String, WMSNumber As Integer, Transparent As Boolean, ImageFormat As String, SRS As String, MapMode As MapMode) As Integer
        Dim NewWMS As New WMS(pService)
        NewWMS.Name = Name
        NewWMS.WMSNumber = WMSNumber
        NewWMS.Transparent = Transparent
        NewWMS.ImageFormat = ImageFormat
        NewWMS.SRS = SRS
        NewWMS.MapMode = MapMode
        NewWMS.Layers = New Layers(pService)
        Dim intID As Integer = 0
        For Each M As IMap In pMaps
            If M.id > intID Then intID = M.id
        Next
        NewWMS.id = intID + 1
        Add(NewWMS)
        Return NewWMS.id
    End Function

    ''' <summary>
    ''' Rejects a map whose id is already present, or whose Name and WMS number both match an
    ''' existing map, showing a translated message with "*" replaced. The casts require Map and
    ''' every listed map to be a WMS. Otherwise the map is stored and saved unless Load is running.
    ''' </summary>
    Public Sub Add(Map As OGCMaps.IMap) Implements OGCMaps.IMaps.Add
        Dim M As WMS
        For Each M In pMaps
            If M.id = Map.id Then
                MsgBox(pLang.getText4Key("maps.ERROR.IDExists").Replace("*", Map.id), MsgBoxStyle.ApplicationModal, pAppName)
                Return
            ElseIf M.Name = Map.Name And M.WMSNumber = CType(Map, WMS).WMSNumber Then
                MsgBox(pLang.getText4Key("maps.ERROR.NameExists").Replace("*", Map.Name), MsgBoxStyle.ApplicationModal, pAppName)
                Return
            End If
        Next

        pMaps.Add(Map)
        If Not loading Then Save()
    End Sub

    Public Function Item(Index As Integer) As OGCMaps.IMap Implements OGCMaps.IMaps.Item
        Return pMaps.Item(Index)
    End Function

    Public Function ItemById(ID As Integer) As OGCMaps.IMap Implements OGCMaps.IMaps.ItemById
        For lngLoop = 1 To Count
            Dim Map As OGCMaps.IMap = Item(lngLoop)
            If Map.id = ID Then Return Item(lngLoop)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same six columns as TMSMaps and as the empty table in Services.getAllMapsAsDataSet;
    ''' Layers holds each map's layer count.
    ''' </summary>
    Public Function GetAsDataSet() As System.Data.DataSet Implements OGCMaps.IMaps.GetAsDataSet
        Dim DS As New DataSet()
        Dim DT As DataTable = DS.Tables.Add("Services")

        Dim Row(5) As String
        DT.Columns.Add("id")
        DT.Columns.Add("Name")
        DT.Columns.Add("Transparent")
        DT.Columns.Add("ImageFormat")
        DT.Columns.Add("SRS")
        DT.Columns.Add("Layers")
        For lngLoop = 1 To Count
            Dim Map As WMS = Item(lngLoop)
            Row(0) = Map.id
            Row(1) = Map.Name
            Row(2) = Map.Transparent
            Row(3) = Map.ImageFormat
            Row(4) = Map.SRS
            Row(5) = Map.Layers.Count
            DT.Rows.Add(Row)
        Next
        Return DS
    End Function

    ''' <summary>
    ''' Removes by 1-based position, not by id, and saves at once.
    ''' </summary>
    Public Sub Delete(Index As Integer) Implements OGCMaps.IMaps.Delete
        pMaps.Remove(Index)
        Save()
    End Sub

    ''' <summary>
    ''' Removes only the first map with that id and saves. When no map matches, nothing is removed
    ''' or saved.
    ''' </summary>
    Public Sub DeleteById(ID As Integer) Implements OGCMaps.IMaps.DeleteById
        For lngLoop = 1 To Count
            Dim Map As OGCMaps.IMap = Item(lngLoop)
            If Map.id = ID Then
                pMaps.Remove(lngLoop)
                Save()
                Return
            End If
        Next
    End Sub

    Public ReadOnly Property Count As Integer Implements OGCMaps.IMaps.Count
        Get
            Return pMaps.Count
        End Get
    End Property
End Class
