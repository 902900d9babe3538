' Edits one saved WMS map in a form. The constructor loads the connection, service and map from
' Config, then builds a checkbox tree of the server's capability layers, with layers already in
' the map checked. It also fills the SRS and image-format combos from the same capabilities and
' disables editing when the map is locked. Checking a group node copies its state down to all
' descendants. btNext2 turns the checked leaf nodes' pipe-separated tags
' (name|style|title|legend|queryable) back into map layers, saves the maps and reloads the
' services.
Imports ConfigLoader

Public Class MapEditor
    ''' <summary>
    ''' Set while UpdateNodes runs, so the AfterCheck events raised by its own Checked assignments
    ''' return at once instead of cascading again.
    ''' </summary>
    Private UpdatingNodes As Boolean = False
    Private CurConn As OgcConnector.OgcConnection = Nothing
    Private CurService As OGCMaps.Service
    Private CurMap As OGCMaps.WMS
    ''' <summary>
    ''' Names of the layers the map already holds; a tree node starts checked when its layer name is
    ''' in this list.
    ''' </summary>
    Private LayerList As List(Of String)
    ''' <summary>
    ''' Copied from CurMap.Locked after the tree is built; while true, BeforeCheck cancels every
    ''' checkbox change.
    ''' </summary>
    Private Locked As Boolean = False

    Private Sub MapEditor_Load(sender As Object, e As EventArgs)

    End Sub

    Public Sub New(ByVal ServiceID As Integer, ByVal MapID As Integer)
        InitializeComponent()

        ' CurConn and CurMap must be set before loadLayersTree and loadCombos, which read both.
        CurConn = Config.getConnection(ServiceID, OGCMaps.MapType.WMS)
        CurService = Config.Services.ItemById(ServiceID)
        CurMap = CurService.Maps.ItemById(MapID)

        LayerList = CurMap.Layers.GetNamesAsList

        loadLayersTree()
        tvLayersTree.ExpandAll()

        loadCombos()
        tbMapName.Text = CurMap.Name

        ' loadCombos already selects by the code after the slash; this loop selects an item only
        ' when its whole text equals CurMap.SRS.
        For c As Integer = 0 To cbSRS.Items.Count - 1
            If cbSRS.Items.Item(c) = CurMap.SRS Then
                cbSRS.SelectedIndex = c
                Exit For
            End If
        Next


        ' Combo items read "mime label", so this whole-text match holds only when the label is
        ' empty; loadCombos already selected by MIME type.
        For c As Integer = 0 To cbImageFormat.Items.Count - 1
            If cbImageFormat.Items.Item(c) = CurMap.ImageFormat Then
                cbImageFormat.SelectedIndex = c
                Exit For
            End If
        Next

        chkTransparent.Checked = CurMap.Transparent


        Text = Config.Lang.getText4Key("Editor")
        Config.Lang.setTexts(Me, Nothing)

        ' Any mode other than FullMap is shown as tiled.
        If CurMap.MapMode = OGCMaps.MapMode.FullMap Then
            rbFull.Checked = True
        Else
            rbTiled.Checked = True
        End If

        ' Locked is assigned only after loadLayersTree, so the pre-checks made while loading pass
        ' BeforeCheck; reordering would cancel them.
        Me.Locked = CurMap.Locked
        If Me.Locked Then
            tbMapName.Enabled = False
            chkTransparent.Enabled = False
            cbImageFormat.Enabled = False
            cbSRS.Enabled = False
            btNext2.Enabled = False
            GroupBox1.Enabled = False
            MsgBox(Config.Lang.getText4Key("main.mapsmenu.lockedmap"))
        End If
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel2.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Builds one of two tree shapes, depending on whether the root capability layer has child
    ''' layers.
    ''' </summary>
    Private Sub loadLayersTree()
        tvLayersTree.Nodes.Clear()

        ' For a childless root, the root layer itself is the only node. Its missing style and
        ' legend objects are created in the capabilities so the tag concatenation below never
        ' reads Nothing. It is not pre-checked from LayerList.
        If CurConn.Capabilities.Capability.Layer.Layers.Count = 0 Then
            ' A root layer without a style gets "default", as a child layer does.
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style) Then CurConn.Capabilities.Capability.Layer.Style = New OgcConnector.Capabilities.Style With {.Name = "default"}
            Dim curNode As TreeNode = tvLayersTree.Nodes.Add(CurConn.Capabilities.Capability.Layer.Name & "|" & CurConn.Capabilities.Capability.Layer.Style.Name & "|all|all", "Todas las capas", 2)
            If IsNothing(CurConn.Capabilities.Capability.Layer.Style.LegendUrl) Then
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl
                CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource = ""
            End If

            curNode.Tag = CurConn.Capabilities.Capability.Layer.Name & "|" & CurConn.Capabilities.Capability.Layer.Style.Name & "|" & CurConn.Capabilities.Capability.Layer.Title & "|" & CurConn.Capabilities.Capability.Layer.Style.LegendUrl.OnlineResource & "|" & CurConn.Capabilities.Capability.Layer.Queryable
            curNode.StateImageIndex = 2
            curNode.SelectedImageIndex = 2
        Else

            ' This container node has children, so GetSelectedNodes never collects its "all|..."
            ' tag.
            Dim MainNode As TreeNode = tvLayersTree.Nodes.Add("all|all|all|all|false", "Todas las capas")
            MainNode.StateImageIndex = 0
            MainNode.SelectedImageIndex = 0

            'Add other layers
            For Each curLayer As OgcConnector.Capabilities.Layer In CurConn.Capabilities.Capability.Layer.Layers
                ' Leaf layers get a real style and legend in their tag. Group layers get "default"
                ' for both and "false" for queryable, then recurse.
                If curLayer.Layers.Count = 0 Then
                    Dim curNode As TreeNode
                    If IsNothing(curLayer.Style) Then
                        ' Without a style, the tag uses "default" for both the style and the
                        ' legend field, e.g. "roads|default|Roads|default|…".
                        curNode = MainNode.Nodes.Add(curLayer.Name & "|default", curLayer.Title, 2)
                        curNode.Tag = curLayer.Name & "|default|" & curLayer.Title & "|default|" & curLayer.Queryable
                    Else
                        curNode = MainNode.Nodes.Add(curLayer.Name & "|" & curLayer.Style.Name, curLayer.Title, 2)

                        ' Created only so that OnlineResource can be read for the tag.
                        If IsNothing(curLayer.Style.LegendUrl) Then
                            curLayer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl()
                        End If

                        curNode.Tag = curLayer.Name & "|" & curLayer.Style.Name & "|" & curLayer.Title & "|" & curLayer.Style.LegendUrl.OnlineResource & "|" & curLayer.Queryable
                    End If
                    curNode.Checked = LayerList.Contains(curLayer.Name)
                Else
                    Dim curNode As TreeNode = MainNode.Nodes.Add(curLayer.Name & "|default", curLayer.Title, 0)
                    curNode.Tag = curLayer.Name & "|default|" & curLayer.Title & "|default|false"
                    ' The node has no children yet when it is checked, so AfterCheck does not
                    ' cascade; the children's own states come from LayerList in LoadSubNodes.
                    curNode.Checked = LayerList.Contains(curLayer.Name)
                    curNode.SelectedImageIndex = 1
                    LoadSubNodes(curNode, curLayer)
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Same rules as the multi-layer branch of loadLayersTree, applied recursively to nested
    ''' groups. Group nodes here leave SelectedImageIndex to AfterSelect.
    ''' </summary>
    Private Sub LoadSubNodes(ByVal MainNode As TreeNode, ByVal MainLayer As OgcConnector.Capabilities.Layer)
        'Add other layers
        For Each curLayer As OgcConnector.Capabilities.Layer In MainLayer.Layers
            If curLayer.Layers.Count = 0 Then
                Dim curNode As TreeNode
                If IsNothing(curLayer.Style) Then
                    curNode = MainNode.Nodes.Add(curLayer.Name & "|default", curLayer.Title, 2)
                    curNode.Tag = curLayer.Name & "|default|" & curLayer.Title & "|default|" & curLayer.Queryable
                Else
                    curNode = MainNode.Nodes.Add(curLayer.Name & "|" & curLayer.Style.Name, curLayer.Title, 2)
                    If IsNothing(curLayer.Style.LegendUrl) Then
                        curLayer.Style.LegendUrl = New OgcConnector.Capabilities.LegendUrl()
                    End If
                    curNode.Tag = curLayer.Name & "|" & curLayer.Style.Name & "|" & curLayer.Title & "|" & curLayer.Style.LegendUrl.OnlineResource & "|" & curLayer.Queryable
                End If
                curNode.Checked = LayerList.Contains(curLayer.Name)
            Else
                Dim curNode As TreeNode = MainNode.Nodes.Add(curLayer.Name & "|default", curLayer.Title, 0)
                curNode.Tag = curLayer.Name & "|default|" & curLayer.Title & "|default|false"
                curNode.Checked = LayerList.Contains(curLayer.Name)
                LoadSubNodes(curNode, curLayer)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Offers only four coordinate systems, taken from the root layer's SRS list by code suffix.
    ''' Duplicates set a flag once, and the item order is fixed (25830, 23030, 4326, 84) whatever
    ''' order the server lists them in.
    ''' </summary>
    Private Sub loadCombos()
        cbSRS.Items.Clear()

        Dim epsg23030 As Boolean = False
        Dim epsg25830 As Boolean = False
        Dim epsg4326 As Boolean = False
        Dim epsg84 As Boolean = False


        For c As Integer = 0 To CurConn.Capabilities.Capability.Layer.SRS.Count - 1
            ' Matching is by ending only, e.g. "EPSG:4326" sets epsg4326 and "CRS:84" sets epsg84.
            If CurConn.Capabilities.Capability.Layer.SRS.Item(c).ToString.EndsWith(":23030") Then
                epsg23030 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(c).ToString.EndsWith(":25830") Then
                epsg25830 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(c).ToString.EndsWith(":4326") Then
                epsg4326 = True
            ElseIf CurConn.Capabilities.Capability.Layer.SRS.Item(c).ToString.EndsWith(":84") Then
                epsg84 = True
            End If
        Next

        If epsg25830 Then cbSRS.Items.Add(Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
        If epsg23030 Then cbSRS.Items.Add(Config.Lang.getText4Key("SRS.23030") & " / EPSG:23030")
        If epsg4326 Then cbSRS.Items.Add(Config.Lang.getText4Key("SRS.4326") & " / EPSG:4326")
        If epsg84 Then cbSRS.Items.Add(Config.Lang.getText4Key("SRS.84") & " / CRS:84")

        ' When the server lists none of the four, EPSG:25830 is offered and selected anyway.
        If cbSRS.Items.Count = 0 Then
            cbSRS.Items.Add(Config.Lang.getText4Key("SRS.25830") & " / EPSG:25830")
            cbSRS.SelectedIndex = 0
        Else
            For c As Integer = 0 To cbSRS.Items.Count - 1
                ' Takes the text after the first "/", e.g. "LABEL / EPSG:25830" gives
                ' "EPSG:25830". This relies on the localized label containing no slash; btNext2
                ' stores the same part.
                If cbSRS.Items.Item(c).ToString.ToUpper.Split("/")(1).Trim = CurMap.SRS Then
                    cbSRS.SelectedIndex = c
                    Exit For
                End If
            Next
        End If


        cbImageFormat.Items.Clear()

        For cont As Integer = 0 To CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Count - 1
            ' Formats need a slash after their first character and a subtype of exactly jpeg, png
            ' or gif. "image/png; mode=8bit" and similar are skipped.
            If CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(cont).IndexOf("/") > 0 Then
                Dim ft As String = CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(cont).Split("/")(1)
                If ft = "jpeg" OrElse ft = "png" OrElse ft = "gif" Then
                    ' Item text is the MIME type, a space, then the localized label, trimmed;
                    ' btNext2 recovers the MIME type as the first space-separated token.
                    cbImageFormat.Items.Add((CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(cont) & " " & Config.Lang.getText4Key("format." & CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(cont).Split("/")(1))).Trim)
                    If CurMap.ImageFormat = CurConn.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.GetMap).Formats.Item(cont) Then
                        cbImageFormat.SelectedIndex = cbImageFormat.Items.Count - 1
                    End If
                Else
                    'Skip
                End If
            Else
                'Skip
            End If
        Next

    End Sub

    ''' <summary>
    ''' Image 0 is the closed-folder icon and 1 the open one; 2 is used for leaves.
    ''' </summary>
    Private Sub tvLayersTree_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles tvLayersTree.AfterCollapse
        e.Node.ImageIndex = 0
    End Sub

    Private Sub tvLayersTree_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles tvLayersTree.AfterExpand
        e.Node.ImageIndex = 1
    End Sub

    ''' <summary>
    ''' Only a change on a node with children cascades, and only when it does not come from
    ''' UpdateNodes itself.
    ''' </summary>
    Private Sub tvLayersTree_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles tvLayersTree.AfterCheck
        If UpdatingNodes Then
            Exit Sub
        End If

        If e.Node.Nodes.Count > 0 Then
            'Actualizar los nodos
            UpdatingNodes = True
            UpdateNodes(e.Node)
            UpdatingNodes = False
        End If
    End Sub

    Private Sub tvLayersTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvLayersTree.AfterSelect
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
    ''' Depth-first, copies the parent's checked state onto every descendant; each assignment raises
    ''' AfterCheck, which UpdatingNodes short-circuits.
    ''' </summary>
    Private Sub UpdateNodes(ByVal Parent As TreeNode)
        For Each curNode As TreeNode In Parent.Nodes
            curNode.Checked = Parent.Checked
            If curNode.Nodes.Count > 0 Then
                UpdateNodes(curNode)
            End If
        Next
    End Sub

    Private Sub tvLayersTree_BeforeCheck(sender As Object, e As TreeViewCancelEventArgs) Handles tvLayersTree.BeforeCheck
        e.Cancel = Me.Locked
    End Sub

    Private Sub btNext2_Click(sender As Object, e As EventArgs) Handles btNext2.Click
        Dim SelectedNodes As New List(Of String)

        GetSelectedNodes(tvLayersTree.Nodes, SelectedNodes)

        ' Or evaluates every condition; the save needs at least one checked leaf, a name and both
        ' combo selections.
        If SelectedNodes.Count = 0 Or tbMapName.Text = "" Or cbImageFormat.SelectedIndex < 0 Or cbSRS.SelectedIndex < 0 Then
            MsgBox(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, Config.AppName)
        Else
            Dim Service As OGCMaps.Service = Nothing

            ' Services are looked up by a case-insensitive URL match with the connection, using
            ' 1-based indexes.
            For c As Integer = 1 To Config.Services.Count
                If Config.Services.Item(c).URL.ToLower = CurConn.Url.ToLower Then
                    Service = Config.Services.Item(c)
                    Exit For
                End If
            Next

            If IsNothing(CurMap) Then Exit Sub
            CurMap.Transparent = chkTransparent.Checked
            ' E.g. "image/png PNG" is stored as "image/png".
            CurMap.ImageFormat = cbImageFormat.SelectedItem.ToString.Split(" ")(0)
            CurMap.SRS = cbSRS.SelectedItem.ToString.Split("/")(1).Trim
            If rbFull.Checked Then
                CurMap.MapMode = OGCMaps.MapMode.FullMap
            Else
                CurMap.MapMode = OGCMaps.MapMode.TiledMap
            End If

            ' The layer list is replaced, not merged: unchecked layers are dropped, and the new
            ' order follows the tree order.
            CurMap.Layers = New OGCMaps.Layers(Service)

            For Each NodeTag As String In SelectedNodes
                Dim sLayer() As String = NodeTag.Split("|")
                ' Tag fields are name, style, title, legend, queryable, passed as name, title,
                ' style, legend. A "|" inside a title would shift the fields. CBool parses "True"
                ' and "false".
                CurMap.Layers.Add(sLayer(0), sLayer(2), sLayer(1), sLayer(3), CBool(sLayer(4)))
            Next


            ' Saves through the service found by URL, then reloads Config's services so other
            ' views see the change.
            Service.Maps.Save()
            Config.LoadServices()
            DialogResult = DialogResult.OK
            Close()

        End If
    End Sub

    ''' <summary>
    ''' Only leaves contribute tags. A checked group adds nothing itself, and a checked leaf under
    ''' an unchecked group is still collected.
    ''' </summary>
    Private Sub GetSelectedNodes(ByVal nodes As TreeNodeCollection, ByRef list As List(Of String))
        For Each node As TreeNode In nodes
            If node.Nodes.Count > 0 Then
                GetSelectedNodes(node.Nodes, list)
            Else
                If node.Checked Then
                    list.Add(node.Tag)
                End If
            End If
        Next
    End Sub

End Class
