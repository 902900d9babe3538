' Runs a two-page wizard dialog: the user picks or types a WMS service URL, the dialog connects to
' it and shows the service's capabilities metadata, then it builds a checkable layer tree with SRS
' and image-format choices, and finally it saves a new map made from the checked layers. Control
' starts in Load, passes to btnConnect_Click (called by the first Next button and again on the tab
' change), then to loadInfo, then to loadLayersTree and loadCombos, and ends in btNext2_Click.
' CurConn holds the last connection and is shared by every step. Each layer node's Tag carries
' pipe-separated fields that GetSelectedNodes collects and btNext2_Click splits.
Imports OGCMaps
Imports OgcConnector
Imports OgcConnector.Capabilities

Public Class Asistant

    ''' <summary>
    ''' Must be set by the caller before the map is saved, because btNext2_Click ends by calling
    ''' loadMapCombo on it so the new map appears there.
    ''' </summary>
    Public OwnerTab As GMain

    Public Sub New()
        InitializeComponent()
        ' btNext2 is wired here rather than through a Handles clause; adding a Handles clause as
        ' well would run the save twice.
        AddHandler btNext2.Click, AddressOf btNext2_Click
    End Sub

    Private Sub Asistant_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Holds the lowest id among WMS services; Integer.MaxValue is the marker for "no WMS
        ' service found".
        Dim MinId As Integer = Integer.MaxValue
        ' The services collection is read with indexes 1 to Count.
        For i As Integer = 1 To ConfigLoader.Config.Services.Count
            If ConfigLoader.Config.Services.Item(i).Type = MapType.WMS Then
                If ConfigLoader.Config.Services.Item(i).id < MinId Then MinId = ConfigLoader.Config.Services.Item(i).id
                cbWMS.Items.Add(ConfigLoader.Config.Services.Item(i).URL)
                ' The active service's URL is preselected, so the combo opens on the service
                ' currently in use.
                If ConfigLoader.Config.Services.Item(i).id = ConfigLoader.Config.ActServiceID Then
                    cbWMS.SelectedIndex = cbWMS.Items.Count - 1
                End If
            End If
        Next

        ' If the active service is a WMS, its capabilities are shown at once.
        If ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Type = MapType.WMS Then
            loadInfo(ConfigLoader.Config.getConnection(ConfigLoader.Config.ActServiceID, MapType.WMS))
        Else
            ' Otherwise, when at least one WMS service exists, the first listed URL is shown and
            ' the capabilities of the lowest-id WMS service are loaded.
            If MinId < Integer.MaxValue Then
                cbWMS.Text = cbWMS.Items(0).ToString
                loadInfo(ConfigLoader.Config.getConnection(MinId, MapType.WMS))
            End If
        End If

        ' Texts come from the language table after the lists are filled, so the dialog title and
        ' control captions follow the configured language.
        Text = ConfigLoader.Config.Lang.getText4Key("Asistant")
        ConfigLoader.Config.Lang.setTexts(Me, Nothing)
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel1.Click, btCancel2.Click
        ' Shared by the cancel buttons of both pages.
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub loadInfo(ByVal wmsConnection As OgcConnector.OgcConnection)

        ' A missing connection leaves the info fields as they were.
        If IsNothing(wmsConnection) Then Exit Sub

        Dim Capabilities As OgcConnector.OgcCapabilities = wmsConnection.Capabilities

        lbVersion.Text = Capabilities.Version
        tbTitle.Text = Capabilities.Service.Title
        tbAbstract.Text = Capabilities.Service.Abstract
        ' The contact section is normalised first so that the chained property reads below never
        ' meet Nothing. Because the argument is ByRef, a freshly created ContactInformation is
        ' written back into Service.
        ReviewContact(Capabilities.Service.ContactInformation)
        lbOrg.Text = Capabilities.Service.ContactInformation.ContactPersonPrimary.ContactOrganization
        lbPerson.Text = Capabilities.Service.ContactInformation.ContactPersonPrimary.ContactPerson
        lbPosition.Text = Capabilities.Service.ContactInformation.ContactPosition
        lbMail.Text = Capabilities.Service.ContactInformation.ContactElectronicMailAddress
        lbTel.Text = Capabilities.Service.ContactInformation.ContactVoiceTelephone
        lbFax.Text = Capabilities.Service.ContactInformation.ContactFacsimileTelephone
        ' Example: Address "Main St 5", PostCode "12345", City "Town", StateOrProvince "Prov",
        ' Country "Land" gives "Main St 5 12345", then "Town(Prov)", then "Land" on three lines.
        If Capabilities.Service.ContactInformation.ContactAddress.Address <> "" Then
            lbDireccion.Text = Capabilities.Service.ContactInformation.ContactAddress.Address _
                               & " " & Capabilities.Service.ContactInformation.ContactAddress.PostCode & vbNewLine _
                               & Capabilities.Service.ContactInformation.ContactAddress.City _
                               & "(" & Capabilities.Service.ContactInformation.ContactAddress.StateOrProvince & ")" & vbNewLine _
                               & Capabilities.Service.ContactInformation.ContactAddress.Country
        Else
            lbDireccion.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Only the ContactInformation object itself, its four string fields and its two sub-objects
    ''' get defaults; the fields inside ContactPersonPrimary and ContactAddress are left as they
    ''' are.
    ''' </summary>
    Private Sub ReviewContact(ByRef Contact As ContactInformation)
        If IsNothing(Contact) Then Contact = New ContactInformation
        If IsNothing(Contact.ContactVoiceTelephone) Then Contact.ContactVoiceTelephone = ""
        If IsNothing(Contact.ContactPosition) Then Contact.ContactPosition = ""
        If IsNothing(Contact.ContactFacsimileTelephone) Then Contact.ContactFacsimileTelephone = ""
        If IsNothing(Contact.ContactElectronicMailAddress) Then Contact.ContactElectronicMailAddress = ""
        If IsNothing(Contact.ContactPersonPrimary) Then Contact.ContactPersonPrimary = New ContactPersonPrimary
        If IsNothing(Contact.ContactAddress) Then Contact.ContactAddress = New ContactAddress
    End Sub

    Private Sub cbWMS_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbWMS.TextChanged
        ' The proxy box is editable only for a URL that is not in the list yet. A known service
        ' shows its stored UseProxy value, and a newly typed URL starts with the proxy on.
        cbProxy.Enabled = Not cbWMS.Items.Contains(cbWMS.Text)
        If cbWMS.SelectedIndex > -1 Then
            cbProxy.Checked = ConfigLoader.Config.Services.ItemByURL(cbWMS.Text).UseProxy
        Else
            cbProxy.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Last connection made; loadLayersTree, loadCombos and btNext2_Click all read it.
    ''' </summary>
    Private CurConn As OgcConnector.OgcConnection = Nothing

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        Dim Proxy As OgcConnector.ProxySettings = Nothing
        ' Proxy settings are built only when the global proxy option is on; otherwise Nothing is
        ' passed. Enable follows the per-service checkbox, while the server and credentials come
        ' from the global config.
        If ConfigLoader.Config.UseProxy Then
            Proxy = New OgcConnector.ProxySettings
            Proxy.Enable = cbProxy.Checked
            Proxy.Server = ConfigLoader.Config.ProxyServer
            Proxy.Port = ConfigLoader.Config.ProxyPort
            Proxy.User = ConfigLoader.Config.ProxyUser
            Proxy.Pass = ConfigLoader.Config.ProxyPwd
            Proxy.BypassList = ""
        End If
        ' Skips reconnecting when the current connection's lower-cased URL equals the combo text,
        ' so repeated calls from Next and the tab change do not reload.
        If Not IsNothing(CurConn) Then
            If CurConn.Url.ToLower = cbWMS.Text Then
                Exit Sub
            End If
        End If

        Try
            ' Any exception clears CurConn, shows the connection error and stops, so the later
            ' steps see no connection.
            CurConn = ConfigLoader.Config.WMSConnections.getConnectionByURL(cbWMS.Text, True, Proxy)
        Catch ex As Exception
            CurConn = Nothing
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, _
                   ConfigLoader.Config.AppName)
            Exit Sub
        End Try

        If Not IsNothing(CurConn) Then
            loadInfo(CurConn)
            'Añadimos el Servicio
            If cbWMS.SelectedIndex < 0 Then
                ' A URL not yet in the list is registered as a new WMS service from its
                ' capabilities title, abstract and version. It is saved, then added to the combo
                ' and selected, so a later btNext2_Click can find it with ItemByURL.
                Dim ID As Integer = ConfigLoader.Config.Services.Add(CurConn.Capabilities.Service.Title, _
                                                                     CurConn.Capabilities.Service.Abstract, _
                                                                     cbWMS.Text, "WMS", CurConn.Capabilities.Version)
                ConfigLoader.Config.Services.ItemById(ID).UseProxy = cbProxy.Checked
                ConfigLoader.Config.Services.Save()
                cbWMS.Items.Add(cbWMS.Text)
                cbWMS.SelectedIndex = cbWMS.Items.Count - 1
            End If
            ' Every successful connection is also added to the shared WMS connection registry.
            ConfigLoader.Config.WMSConnections.Add(CurConn)
        Else
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), _
                   MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, _
                   ConfigLoader.Config.AppName)
        End If

    End Sub

    Private Sub btNext1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext1.Click
        Try
            ' Reuses the connect handler with no sender. The wizard moves to the layers page only
            ' when a connection exists.
            btnConnect_Click(Nothing, Nothing)
            If Not IsNothing(CurConn) Then
                ' Selecting the tab raises SelectedIndexChanged, which connects again (returning
                ' early when the URL matches) and builds the tree.
                tcAsistant.SelectTab(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TabPage2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcAsistant.SelectedIndexChanged
        ' On the change of tab: Mono raises a tab page's Enter again on every focus move inside it.
        If tcAsistant.SelectedTab IsNot TabPage2 Then Exit Sub
        ' Connects here too, so a user who clicks the second tab directly, without pressing Next,
        ' still gets a connection.
        btnConnect_Click(Nothing, Nothing)
        If Not IsNothing(CurConn) Then
            loadLayersTree()
            loadCombos()
        End If
    End Sub

    Private Sub loadLayersTree()
        ' The tree is rebuilt from scratch on each entry to the page.
        tvLayersTree.Nodes.Clear()
        Dim MainNode As TreeNode
        If CurConn.Capabilities.Capability.Layer.Layers.Count = 0 Then
            ' A root layer with no children becomes one leaf node with a four-field Tag and no
            ' Queryable part. A root layer without a style gets "default", as a child layer does.
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style) Then CurConn.Capabilities.Capability.Layer.Style = New Capabilities.Style With {.Name = "default"}
            ' The node key is Name|Style|all|all; image index 2 marks a leaf.
            MainNode = tvLayersTree.Nodes.Add(CurConn.Capabilities.Capability.Layer.Name & "|" & CurConn.Capabilities.Capability.Layer.Style.Name & "|all|all", "Todas las capas", 2)
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style.LegendUrl) Then
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl = New LegendUrl
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource = ""
            End If

            ' Example: root "base" with style "default" and title "Base" gives the Tag
            ' "base|default|Base|" followed by the legend URL, which is empty when none was given.
            MainNode.Tag = CurConn.Capabilities.Capability.Layer.Name & "|" & CurConn.Capabilities.Capability.Layer.Style.Name & "|" & _
                CurConn.Capabilities.Capability.Layer.Title & "|" & CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource
            MainNode.StateImageIndex = 2
            MainNode.SelectedImageIndex = 2
        Else
            ' With children, the root node has a key but no Tag. Because it has children,
            ' GetSelectedNodes never collects it. Image 0 is the closed-folder icon.
            MainNode = tvLayersTree.Nodes.Add("all|all|all|all|false", "Todas las capas")
            MainNode.StateImageIndex = 0
            MainNode.SelectedImageIndex = 0
            For Each Layer As Capabilities.Layer In CurConn.Capabilities.Capability.Layer.Layers
                ' A leaf child becomes a checkable layer node; a child that has its own children
                ' becomes a folder.
                If Layer.Layers.Count = 0 Then
                    Dim SubNode As TreeNode
                    If IsNothing(Layer.Style) Then
                        ' Example: layer "roads" titled "Roads" with no style gets the key
                        ' "roads|default" and a Tag starting "roads|default|Roads|default|",
                        ' followed by its Queryable value.
                        SubNode = MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 2)
                        SubNode.Tag = Layer.Name & "|default|" & Layer.Title & "|default|" & Layer.Queryable
                    Else
                        SubNode = MainNode.Nodes.Add(Layer.Name & "|" & Layer.Style.Name, Layer.Title, 2)
                        ' The LegendUrl is filled in so that reading OnlineResource does not hit
                        ' Nothing; a Nothing OnlineResource concatenates as an empty string.
                        If IsNothing(Layer.Style.LegendUrl) Then
                            Layer.Style.LegendUrl = New LegendUrl
                        End If
                        SubNode.Tag = Layer.Name & "|" & Layer.Style.Name & "|" & Layer.Title & "|" & Layer.Style.LegendUrl.OnlineResource & "|" & Layer.Queryable
                    End If
                Else
                    ' Group layers get folder image 0, selected image 1 and a Tag whose queryable
                    ' field is "false". Their own children are added recursively.
                    Dim SubNode As TreeNode = MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 0)
                    SubNode.Tag = Layer.Name & "|default|" & Layer.Title & "|default|" & "false"
                    SubNode.SelectedImageIndex = 1
                    LoadSubNodes(SubNode, Layer)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the same leaf and group rules as the top-level loop to every deeper level; selected
    ''' images for these groups are set later by AfterSelect.
    ''' </summary>
    Private Sub LoadSubNodes(ByVal MainNode As TreeNode, ByVal MainLayer As OgcConnector.Capabilities.Layer)
        For Each Layer As Capabilities.Layer In MainLayer.Layers
            If Layer.Layers.Count = 0 Then
                Dim SubNode As TreeNode
                If IsNothing(Layer.Style) Then
                    SubNode = MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 2)
                    SubNode.Tag = Layer.Name & "|default|" & Layer.Title & "|default|" & Layer.Queryable
                Else
                    SubNode = MainNode.Nodes.Add(Layer.Name & "|" & Layer.Style.Name, Layer.Title, 2)
                    If IsNothing(Layer.Style.LegendUrl) Then
                        Layer.Style.LegendUrl = New LegendUrl
                    End If
                    SubNode.Tag = Layer.Name & "|" & Layer.Style.Name & "|" & Layer.Title & "|" & Layer.Style.LegendUrl.OnlineResource & "|" & Layer.Queryable
                End If
            Else
                Dim SubNode As TreeNode = MainNode.Nodes.Add(Layer.Name & "|default", Layer.Title, 0)
                SubNode.Tag = Layer.Name & "|default|" & Layer.Title & "|default|" & "false"
                LoadSubNodes(SubNode, Layer)
            End If
        Next
    End Sub

    Private Sub loadCombos()
        'Recogemos los tipos de SRS
        cbSRS.Items.Clear()
        ' One flag per supported SRS, so each entry is added once and in a fixed order, however
        ' often or in whatever order the capabilities list it.
        Dim AddEpsg23030 As Boolean = False
        Dim AddEpsg25830 As Boolean = False
        Dim AddEpsg4326 As Boolean = False
        Dim AddCrs84 As Boolean = False
        ' Only the root layer's SRS list is read, matched by suffix: "EPSG:4326" sets AddEpsg4326,
        ' and "CRS:84" sets AddCrs84.
        For i As Integer = 0 To CurConn.Capabilities.Capability.Layer.SRS.Count - 1
            If CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":23030") Then
                AddEpsg23030 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":25830") Then
                AddEpsg25830 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":4326") Then
                AddEpsg4326 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS(i).ToString.EndsWith(":84") Then
                AddCrs84 = True
            End If
        Next

        ' Entries are added in the fixed order 25830, 23030, 4326, 84, each labelled "<language
        ' text> / <code>".
        If AddEpsg25830 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        If AddEpsg23030 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.23030") & " / EPSG:23030")
        If AddEpsg4326 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.4326") & " / EPSG:4326")
        If AddCrs84 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.84") & " / CRS:84")

        ' If nothing matched, the 25830 entry is still offered, so the combo is never empty.
        If cbSRS.Items.Count = 0 Then cbSRS.Items.Add(ConfigLoader.Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        ' Clear has reset the selection to -1, so the first entry is always selected here.
        If cbSRS.SelectedIndex < 0 Then cbSRS.SelectedIndex = 0

        'Recogemos los tipos de formato de imagen a usar (solo los de PNG, GIF y JPEG)
        cbImageFormat.Items.Clear()
        ' Keeps only GetMap formats with a slash after the first character whose subtype is
        ' exactly jpeg, png or gif. For example, "image/png" is kept as "image/png" plus its
        ' format.png caption, while "image/png; mode=8bit" is skipped.
        For i As Integer = 0 To CurConn.Capabilities.Capability.Request.Operations(OperationName.GetMap).Formats.Count - 1
            If CurConn.Capabilities.Capability.Request.Operations(OperationName.GetMap).Formats.Item(i).IndexOf("/") > 0 Then
                Dim Formato As String = CurConn.Capabilities.Capability.Request.Operations(OperationName.GetMap).Formats.Item(i).Split("/")(1)
                If Not Formato = "jpeg" AndAlso Not Formato = "png" AndAlso Not Formato = "gif" Then Continue For
                cbImageFormat.Items.Add((CurConn.Capabilities.Capability.Request.Operations(OperationName.GetMap).Formats.Item(i) & " " & _
                                         ConfigLoader.Config.Lang.getText4Key("format." & _
                                                                              CurConn.Capabilities.Capability.Request.Operations(OperationName.GetMap).Formats.Item(i). _
                                                                              Split("/")(1))).Trim)
            Else

            End If
        Next
        ' No format is selected when none qualifies, which btNext2_Click rejects.
        If cbImageFormat.Items.Count > 0 Then cbImageFormat.SelectedIndex = 0
    End Sub

    Private Sub tvLayersTree_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCollapse
        ' Collapsed folders show image 0 and expanded folders show image 1.
        e.Node.ImageIndex = 0
    End Sub

    Private Sub tvLayersTree_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterExpand
        e.Node.ImageIndex = 1
    End Sub

    ''' <summary>
    ''' Set while UpdateNodes runs, because each child's Checked change raises AfterCheck again.
    ''' </summary>
    Private UpdatingNodes As Boolean = False

    Private Sub tvLayersTree_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterCheck
        If UpdatingNodes Then Exit Sub
        ' Only a node with children passes its state down; a leaf change affects nothing else.
        If e.Node.Nodes.Count > 0 Then
            UpdatingNodes = True
            UpdateNodes(e.Node)
            UpdatingNodes = False
        End If
    End Sub

    ''' <summary>
    ''' The selected image follows the node's kind and state: 1 for an open folder, 0 for a closed
    ''' folder, 2 for a leaf.
    ''' </summary>
    Private Sub tvLayersTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvLayersTree.AfterSelect
        If e.Node.Nodes.Count > 0 Then
            If e.Node.IsExpanded Then
                e.Node.SelectedImageIndex = 1
            Else
                e.Node.SelectedImageIndex = 0
            End If
        Else
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    ''' <summary>
    ''' Copies the parent's Checked value depth-first into every descendant.
    ''' </summary>
    Private Sub UpdateNodes(ByVal Parent As TreeNode)
        For Each SubNode As TreeNode In Parent.Nodes
            SubNode.Checked = Parent.Checked
            If SubNode.Nodes.Count > 0 Then UpdateNodes(SubNode)
        Next
    End Sub

    Private Sub Select_Map_Layers(ByVal MapID As Integer)
    End Sub

    ''' <summary>
    ''' Adds the map to the connected service's maps and makes it the active map. The Tag fields are
    ''' read as MapEditor reads them; the four-field Tag of a childless root layer counts as not
    ''' queryable.
    ''' </summary>
    Private Sub btNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SelectedNodes As New List(Of String)
        GetSelectedNodes(tvLayersTree.Nodes, SelectedNodes)
        ' A map needs at least one checked leaf, a name and an image format.
        If SelectedNodes.Count = 0 Or tbMapName.Text = "" Or cbImageFormat.SelectedIndex < 0 Then
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
            Exit Sub
        End If

        ' The service is found by the connection's URL, which btnConnect_Click registered if it
        ' was new.
        Dim Service As OGCMaps.Service = ConfigLoader.Config.Services.ItemByURL(CurConn.Url)
        Dim Maps As OGCMaps.WMSMaps = Service.Maps
        Dim Mode As MapMode = MapMode.TiledMap
        If rbFull.Checked Then Mode = MapMode.FullMap
        ' The format is the combo text before its first space ("image/png PNG" gives "image/png").
        ' The SRS is the text after "/", trimmed ("… / EPSG:4326" gives "EPSG:4326").
        Dim MapID As Integer = Maps.Add(tbMapName.Text, 0, chkTransparent.Checked, cbImageFormat.SelectedItem.ToString.Split(" ")(0), _
                                        cbSRS.SelectedItem.ToString.Split("/")(1).Trim, Mode)
        ' A refused name (already in the service) was reported by Add, and no map has this id.
        Dim Map As OGCMaps.WMS = Maps.ItemById(MapID)
        If IsNothing(Map) Then Exit Sub
        For Each NodeTag As String In SelectedNodes
            ' Tag fields in order: name, style, title, legend URL, and queryable when present.
            Dim sLayer() As String = NodeTag.Split("|")
            ' Layers.Add takes them reordered as name, title, style, legend, queryable.
            Map.Layers.Add(sLayer(0), sLayer(2), sLayer(1), sLayer(3), sLayer.Length > 4 AndAlso CBool(sLayer(4)))
        Next
        ' The maps are saved before the active ids are stored and the config is saved, so the
        ' active map id refers to a saved map.
        Maps.Save()

        ConfigLoader.Config.ActServiceID = Service.id
        ConfigLoader.Config.ActMapID = MapID
        ConfigLoader.Config.Save()
        OwnerTab.loadMapCombo()
        DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Collects the Tags of checked leaves only; the Checked state of folder nodes is never read,
    ''' and their descendants are always searched.
    ''' </summary>
    Private Sub GetSelectedNodes(ByVal nodes As TreeNodeCollection, ByRef list As List(Of String))
        For Each node As TreeNode In nodes
            If node.Nodes.Count > 0 Then
                GetSelectedNodes(node.Nodes, list)
            Else
                If node.Checked Then list.Add(node.Tag)
            End If
        Next
    End Sub

End Class
