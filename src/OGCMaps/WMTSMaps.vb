Imports System.IO
Imports Internationalization

''' <summary>
''' Keeps the WMTS maps of one service in a 1-based Collection, filled from the service's web source
''' and from a local XML file next to the assembly. Maps from the web source get negated ids and are
''' always locked, and Save writes only maps with positive ids, so they never reach the local file.
''' Add, Delete and DeleteById save at once unless a load is running.
''' </summary>
Public Class WMTSMaps
    Implements IMaps

    Private ReadOnly pAppName As String
    Private pLang As Internationalization.Language
    Private pMaps As Collection
    ''' <summary>
    ''' True while Load runs, so each Add does not rewrite the file that is still being read.
    ''' </summary>
    Private loading As Boolean = False
    Private pService As Service

    Public Sub New(Service As Service, Lang As Internationalization.Language, AppName As String)
        pAppName = AppName
        SetLang(Lang)
        pService = Service
        ' Empty until Load or Add fills it.
        pMaps = New Collection
    End Sub

    Public Sub SetLang(Lang As Internationalization.Language) Implements IMaps.SetLang
        pLang = Lang
    End Sub

    ''' <summary>
    ''' Returns the assembly's directory with its trailing separator by cutting the last path
    ''' segment off its location, e.g. /opt/app/x.dll gives /opt/app/.
    ''' </summary>
    Private Function getMyPath() As String
        Dim dllInfo As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Return dllInfo.Location.Substring(0, dllInfo.Location.Length - dllInfo.Location.Split(IO.Path.DirectorySeparatorChar).GetValue(dllInfo.Location.Split(IO.Path.DirectorySeparatorChar).GetUpperBound(0)).ToString.Length)
    End Function

    Private Function getFileName() As String
        ' For service id 7 this gives <assembly dir>services<sep>Service_7_Maps.xml.
        Return getMyPath() & "services" & IO.Path.DirectorySeparatorChar & "Service_" & pService.id & "_Maps.xml"
    End Function

    Public Sub Load() Implements IMaps.Load
        loading = True
        ' The web source is read first, then the local file; both go through Add, which rejects
        ' duplicate ids and names.
        If pService.WebSource <> "" Then
            LoadMapsFromXML(pService.WebSource)
        End If
        Dim MapsFile As String = getFileName()
        If File.Exists(MapsFile) Then
            LoadMapsFromXML(MapsFile, True)
        End If
        loading = False
    End Sub

    ''' <summary>
    ''' Builds one WMTS per /Maps/Map element from its id and locked attributes and its Name,
    ''' LayerName, ImageFormat and TileMatrix children.
    ''' </summary>
    Private Sub LoadMapsFromXML(strFilename As String, Optional Local As Boolean = False)
        Try
            Dim xmlDoc = GenericFunctions.LoadXML(strFilename)
            Dim xPath As Xml.XPath.XPathNavigator = xmlDoc.CreateNavigator()
            xPath.MoveToRoot()
            Dim xpIterator As Xml.XPath.XPathNodeIterator = xPath.Select("/Maps/Map")
            Do While (xpIterator.MoveNext())
                Dim id As Integer = PunComa(xpIterator.Current.GetAttribute("id", String.Empty))
                Dim locked As Boolean = False
                ' Web source entries are always locked, and local entries only when their locked
                ' attribute is "1".
                If Local = False Or xpIterator.Current.GetAttribute("locked", String.Empty) = "1" Then locked = True
                Dim LayerName As String = xpIterator.Current.SelectSingleNode("LayerName").Value
                Dim SRS As String = xpIterator.Current.SelectSingleNode("TileMatrix").Value
                Dim NewWMTS As New WMTS(xpIterator.Current.SelectSingleNode("Name").Value, pService, LayerName, xpIterator.Current.SelectSingleNode("ImageFormat").Value, SRS) With {.id = id, .Locked = locked}
                ' A web source id of 3 becomes -3, which keeps it apart from local ids and out of
                ' Save.
                If Not Local Then NewWMTS.id = -NewWMTS.id
                Add(NewWMTS)
            Loop
        Catch ex As Exception
            ' A failing web source is only reported, so Load goes on to the local file; a failing
            ' local file resets loading and rethrows.
            If Local = False Then
                If ex.Message.IndexOf("(404)") > 0 Then
                    MsgBox("NO SE PUDO RECUPERAR EL WEBSOURCE")
                Else
                    MsgBox(ex.Message)
                End If
            Else
                MsgBox("Error loading the file: " & strFilename & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, , "Loading Error")
                loading = False
                Throw (ex)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for empty or non-numeric text, otherwise converts the text to Double after
    ''' swapping the decimal mark to the current culture's. A culture with a comma decimal mark
    ''' reads "1.1" as 11 and "1,1" as 1.1, so the test below is true only there; then "2.5" becomes
    ''' "2,5" and converts to 2.5.
    ''' </summary>
    Private Function PunComa(TexNumero As String) As Double
        If TexNumero = "" Or Not IsNumeric(TexNumero) Then Return 0
        If TexNumero.IndexOf(".") >= 0 Then
            If CDbl("1.1") > CDbl("1,1") Then
                PunComa = TexNumero.Replace(".", ",")
            Else
                PunComa = TexNumero
            End If
        Else
            If CDbl("1.1") > CDbl("1,1") Then
                PunComa = TexNumero
            Else
                PunComa = TexNumero.Replace(",", ".")
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the whole file from the current collection, replacing its earlier contents.
    ''' </summary>
    Public Sub Save() Implements IMaps.Save
        Dim MapsFile As String = getFileName()
        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim Maps, Map As Xml.XmlNode
            Dim Attr As Xml.XmlAttribute
            Maps = xmlDoc.CreateElement("Maps")
            xmlDoc.AppendChild(Maps)
            For I As Integer = 1 To Count
                Dim WMTS As WMTS = Item(I)
                ' Ids of zero or below, which include every web source map, are not written.
                If WMTS.id > 0 Then

                    Map = xmlDoc.CreateElement("Map")
                    Attr = xmlDoc.CreateAttribute("id")
                    Attr.Value = WMTS.id
                    Map.Attributes.Append(Attr)
                    Attr = xmlDoc.CreateAttribute("locked")
                    If WMTS.Locked = True Then
                        ' Written as 1 or 0 to match the "1" that LoadMapsFromXML checks for.
                        Attr.Value = 1
                    Else
                        Attr.Value = 0
                    End If
                    Map.Attributes.Append(Attr)

                    AddChild(xmlDoc, Map, "Name", WMTS.Name)
                    AddChild(xmlDoc, Map, "LayerName", WMTS.LayerName)
                    AddChild(xmlDoc, Map, "WMTS", WMTS.WMTSNumber)
                    AddChild(xmlDoc, Map, "ImageFormat", WMTS.ImageFormat)
                    ' SRS is stored under TileMatrix, which LoadMapsFromXML reads back into SRS.
                    AddChild(xmlDoc, Map, "TileMatrix", WMTS.SRS)
                    Maps.AppendChild(Map)
                End If
            Next
            xmlDoc.Save(getFileName)
        Catch ex As Exception
            MsgBox("Error saving the file: " & MapsFile & " (" & ex.Message & ")" & vbCrLf & vbCrLf & ex.ToString, , "Saving Error")
            loading = False
            Throw (ex)
        End Try
    End Sub
    Private Sub AddChild(XMLDoc As Xml.XmlDocument, Parent As Xml.XmlNode, Name As String, Value As String)
        Dim XmlNode As Xml.XmlNode

        XmlNode = XMLDoc.CreateElement(Name)
        XmlNode.InnerText = Value
        Parent.AppendChild(XmlNode)
    End Sub

    Public ReadOnly Property GetConfigFile As String Implements IMaps.GetConfigFile
        Get
            Return getFileName()
        End Get
    End Property

    ''' <summary>
    ''' Gives the new map an id one above the highest present, and at least 1, e.g. ids -2, 1 and 4
    ''' give 5; the map uses this collection's service. Returns the new id.
    ''' </summary>
    Public Function Add(Name As String, Service As Service, LayerName As String, ImageFormat As String, SRS As String) As Integer
        Dim NewWMTS As New WMTS(Name, pService, LayerName, ImageFormat, SRS)
        Dim ID As Integer = 0

        For Each Map As IMap In pMaps
            If Map.id > ID Then
                ID = Map.id
            End If
        Next Map

        NewWMTS.id = ID + 1
        Add(NewWMTS)

        Return NewWMTS.id
    End Function

    ''' <summary>
    ''' Rejects a map with an id already present, or with the same Name and WMTSNumber as an
    ''' existing one, showing a localized message with "*" replaced by the id or name. Otherwise
    ''' appends it and saves unless loading.
    ''' </summary>
    Public Sub Add(Map As IMap) Implements IMaps.Add
        'NO PUEDEN REPETIRSE LOS ID Y LOS NOMBRES DENTRO DE UN MISMO GRUPO
        For Each ExistingMap As WMTS In pMaps
            If ExistingMap.id = Map.id Then
                MsgBox(pLang.getText4Key("maps.ERROR.IDExists").Replace("*", Map.id), , pAppName)
                Exit Sub
            End If
            If ExistingMap.Name = Map.Name And ExistingMap.WMTSNumber = DirectCast(Map, WMTS).WMTSNumber Then
                MsgBox(pLang.getText4Key("maps.ERROR.NameExists").Replace("*", Map.Name), , pAppName)
                Exit Sub
            End If
        Next
        pMaps.Add(Map)
        If Not loading Then Save()
    End Sub

    ''' <summary>
    ''' Index is 1-based, as Collection is.
    ''' </summary>
    Public Function Item(Index As Integer) As IMap Implements IMaps.Item
        Item = pMaps.Item(Index)
    End Function

    ''' <summary>
    ''' Linear search returning the first map with the id, or Nothing if there is none.
    ''' </summary>
    Public Function ItemById(ID As Integer) As IMap Implements IMaps.ItemById
        For I As Integer = 1 To Count
            Dim Map As IMap = Item(I)
            If Map.id = ID Then
                ItemById = Map
                Exit Function
            End If
        Next
        ItemById = Nothing
    End Function

    ''' <summary>
    ''' Returns one table named "Services" with one row per map in collection order, negative ids
    ''' included; Transparent is always empty and Layers carries LayerName.
    ''' </summary>
    Public Function GetAsDataSet() As DataSet Implements IMaps.GetAsDataSet
        Dim Data As New DataSet
        Dim Tabla As DataTable = Data.Tables.Add("Services")

        ' Indexes 0 to 5 give six values, one per column added below.
        Dim vVals(5) As String

        Tabla.Columns.Add("id")
        Tabla.Columns.Add("Name")
        Tabla.Columns.Add("Transparent")
        Tabla.Columns.Add("ImageFormat")
        Tabla.Columns.Add("SRS")
        Tabla.Columns.Add("Layers")

        For I As Integer = 1 To Count
            Dim WMTS As WMTS = Item(I)

            vVals(0) = WMTS.id
            vVals(1) = WMTS.Name
            vVals(2) = ""
            vVals(3) = WMTS.ImageFormat
            vVals(4) = WMTS.SRS
            vVals(5) = WMTS.LayerName

            Tabla.Rows.Add(vVals)
        Next

        Return Data
    End Function

    ''' <summary>
    ''' Removes by 1-based position, then rewrites the file.
    ''' </summary>
    Public Sub Delete(Index As Integer) Implements IMaps.Delete
        pMaps.Remove(Index)
        Save()
    End Sub

    Public Sub DeleteById(ID As Integer) Implements IMaps.DeleteById
        ' Removes only the first match and saves; with no match nothing changes and nothing is
        ' saved.
        For I As Integer = 1 To Count
            If Item(I).id = ID Then
                pMaps.Remove(I)
                Save()
                Exit Sub
            End If
        Next
    End Sub

    Public ReadOnly Property Count As Integer Implements IMaps.Count
        Get
            Return pMaps.Count
        End Get
    End Property
End Class
