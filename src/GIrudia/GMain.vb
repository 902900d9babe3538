' Drives the plugin's docked panel inside AutoCAD. It picks the active map from the configured
' services, fetches or removes the background image for the current drawing, and switches between
' the map view and the tool panels for coordinates, searches, proxy, LIDAR, identification and
' terrain profile. Every setting it touches lives in ConfigLoader.Config, which fills the controls
' and is saved back on most user changes. Load fills the combos, and setting their SelectedIndex
' fires the change handlers, so the language texts, IMAGEFRAME and the active map are applied
' through the same handlers the user triggers. Background work goes through getActiveDocMapGetter
' with the synchronization context captured when the control is built, and most actions end with
' AppActivate, which returns focus to the AutoCAD main window.
Imports System.Diagnostics
Imports System.Net
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Windows
Imports System.Windows
Imports System.Windows.Forms
Imports System.Threading
Imports Internationalization

Public Class GMain
    ''' <summary>
    ''' Captured once when the instance is created and handed to every getActiveDocMapGetter call,
    ''' so the getter receives the context of the thread that built this control.
    ''' </summary>
    Dim context As SynchronizationContext = System.Threading.SynchronizationContext.Current
    ''' <summary>
    ''' Stays True until GMain_Load finishes. cbLangs_SelectedIndexChanged checks it, so selecting
    ''' the saved language during Load does not save the config again.
    ''' </summary>
    Dim Loading As Boolean = True

    ''' <summary>
    ''' Relabels the menus from the active language's key table, using each item's Tag as the key.
    ''' The first call comes from inside GMain_Load, when cbLangs gets its initial selection. At
    ''' that point the IMAGEFRAME items and the search sub-items do not exist yet. It runs again on
    ''' every language change.
    ''' </summary>
    Public Sub loadLang()
        'Traduction will be done throght the o.control (pageGMain) tag=X.XXX.XXX
        ConfigLoader.Config.Lang.setTexts(Me, tips)

        mnuAdd.Text = ConfigLoader.Config.Lang.getText4Key(mnuAdd.Tag)
        mnuAddWMTS.Text = ConfigLoader.Config.Lang.getText4Key(mnuAddWMTS.Tag)
        mnuEdit.Text = ConfigLoader.Config.Lang.getText4Key(mnuEdit.Tag)
        mnuRemove.Text = ConfigLoader.Config.Lang.getText4Key(mnuRemove.Tag)
        mnuGoToCoordinates.Text = ConfigLoader.Config.Lang.getText4Key(mnuGoToCoordinates.Tag)

        ' Search labels come from each search's own Traductions dictionary keyed by ActLang, not
        ' from the language table. When ActLang has no entry, another entry of the same dictionary
        ' is used. With one search the top menu item carries the text. With more, each sub-item is
        ' found by the search ID stored in its Tag.
        Select Case ConfigLoader.Config.Searches.Count
            Case 0
            Case 1
                Dim OneSearchText As String
                If ConfigLoader.Config.Searches(1).Traductions.ContainsKey(ConfigLoader.Config.ActLang) Then
                    OneSearchText = ConfigLoader.Config.Searches(1).Traductions(ConfigLoader.Config.ActLang)
                Else
                    OneSearchText = ConfigLoader.Config.Searches(1).Traductions(ConfigLoader.Config.Searches(1).Traductions(0))
                End If
                mnuSearch.Text = OneSearchText
            Case Else
                mnuSearch.Text = ConfigLoader.Config.Lang.getText4Key(mnuSearch.Tag)
                For Each menu As ToolStripItem In mnuSearch.DropDownItems
                    If ConfigLoader.Config.Searches(menu.Tag).Traductions.ContainsKey(ConfigLoader.Config.ActLang) Then
                        menu.Text = ConfigLoader.Config.Searches(menu.Tag).Traductions(ConfigLoader.Config.ActLang)
                    Else
                        menu.Text = ConfigLoader.Config.Searches(menu.Tag).Traductions(ConfigLoader.Config.Searches(menu.Tag).Traductions(0))
                    End If
                Next
        End Select


        'IMAGEFRAME
        mnuIMAGEFRAMEHeader.Text = ConfigLoader.Config.Lang.getText4Key(mnuIMAGEFRAMEHeader.Tag)
        ' On the first call from Load the combo is still empty, so this guard skips the relabel,
        ' and Load adds the three items afterwards. Later calls replace the three positions in
        ' place, so SelectedIndex keeps pointing at the same frame option.
        If cbIMAGEFRAME.Items.Count > 0 Then
            cbIMAGEFRAME.Items(0) = ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.0")
            cbIMAGEFRAME.Items(1) = ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.1")
            cbIMAGEFRAME.Items(2) = ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.2")
        End If

        For Each menu As ToolStripItem In mnuIdentify.DropDownItems
            menu.Text = ConfigLoader.Config.Lang.getText4Key(menu.Tag)
        Next
        mnuTerrainProfile.Text = ConfigLoader.Config.Lang.getText4Key(mnuTerrainProfile.Tag)
        mnuOptions.Text = ConfigLoader.Config.Lang.getText4Key(mnuOptions.Tag)
        mnuGetLidarHeight.Text = ConfigLoader.Config.Lang.getText4Key(mnuGetLidarHeight.Tag)
        mnuIdentify.Text = ConfigLoader.Config.Lang.getText4Key(mnuIdentify.Tag)
        mnuAutoRequest.Text = ConfigLoader.Config.Lang.getText4Key(mnuAutoRequest.Tag)
        mnuShowToolbar.Text = ConfigLoader.Config.Lang.getText4Key(mnuShowToolbar.Tag)
        mnuProxyServer.Text = ConfigLoader.Config.Lang.getText4Key(mnuProxyServer.Tag)


        mnuHelp.Text = ConfigLoader.Config.Lang.getText4Key(mnuHelp.Tag)
        mnuAbout.Text = ConfigLoader.Config.Lang.getText4Key(mnuAbout.Tag)

        G_Irudia.ToolbarAndRibbonManager.ShowToolbarOrRibbon(False)

    End Sub

    ''' <summary>
    ''' Sets process-wide network settings, loads the config if needed, then fills the controls. The
    ''' language must be selected before the IMAGEFRAME items are added. Loading is cleared only at
    ''' the end, so the language selection made here does not save the config.
    ''' </summary>
    Private Sub GMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Certificates are accepted only when validation reported no policy errors, and only TLS
        ' 1.1 and 1.2 are offered. Both settings apply to every ServicePointManager connection in
        ' the process, not just this control.
        ServicePointManager.ServerCertificateValidationCallback =
        Function(certSender, certificate, chain, sslPolicyErrors)
            Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End Function
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
        If ConfigLoader.Config.IsConfigLoaded = False Then
            ConfigLoader.Config.LoadConfig()
        End If


        lbTitle.Text = ConfigLoader.Config.AppName

        'Langs 
        For LI As Integer = 0 To Language.getAvailables.Tables(0).Rows.Count - 1
            cbLangs.Items.Add(Language.getAvailables.Tables(0).Rows.Item(LI).Item("LangName"))
            If Language.getAvailables.Tables(0).Rows.Item(LI).Item("LangCode") = ConfigLoader.Config.Lang.LanguageCode Then
                cbLangs.SelectedIndex = LI
            End If
        Next


        mnuAutoRequest.Checked = ConfigLoader.Config.AutoRequest
        mnuShowToolbar.Checked = ConfigLoader.Config.MostrarToolbar


        'IMAGEFRAME
        cbIMAGEFRAME.Items.Add(ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.0"))
        cbIMAGEFRAME.Items.Add(ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.1"))
        cbIMAGEFRAME.Items.Add(ConfigLoader.Config.Lang.getText4Key("IMAGEFRAME.2"))
        ' Setting SelectedIndex fires cbIMAGEFRAME_SelectedIndexChanged. That handler does not
        ' check Loading, so even during Load it saves the config and pushes the value to AutoCAD's
        ' IMAGEFRAME system variable. The stored value must be 0, 1 or 2 to be a valid index.
        cbIMAGEFRAME.SelectedIndex = ConfigLoader.Config.IMAGEFRAME


        ' Selecting the active map inside loadMapCombo triggers cbMapas_SelectedIndexChanged. That
        ' handler fills the service labels and, if a background is already shown, fetches it
        ' again.
        loadMapCombo()

        ' With no searches the menu is hidden. With one, the top item itself is clickable and has
        ' no Tag, so SearchClick falls back to search 1. With several, one sub-item is added per
        ' search, and its Tag holds the search ID passed to CtlSearches1.Prepare. The handlers are
        ' attached here, so this block relies on Load running once.
        Select Case ConfigLoader.Config.Searches.Count
            Case 0
                mnuSearch.Visible = False
            Case 1
                Dim OneSearchText As String
                If ConfigLoader.Config.Searches(1).Traductions.ContainsKey(ConfigLoader.Config.ActLang) Then
                    OneSearchText = ConfigLoader.Config.Searches(1).Traductions(ConfigLoader.Config.ActLang)
                Else
                    OneSearchText = ConfigLoader.Config.Searches(1).Traductions(ConfigLoader.Config.Searches(1).Traductions(0))
                End If
                mnuSearch.Text = OneSearchText
                AddHandler mnuSearch.Click, AddressOf SearchClick
            Case Else
                For SrcID As Integer = 1 To ConfigLoader.Config.Searches.Count
                    Dim SearchText As String
                    If ConfigLoader.Config.Searches(SrcID).Traductions.ContainsKey(ConfigLoader.Config.ActLang) Then
                        SearchText = ConfigLoader.Config.Searches(SrcID).Traductions(ConfigLoader.Config.ActLang)
                    Else
                        SearchText = ConfigLoader.Config.Searches(SrcID).Traductions(ConfigLoader.Config.Searches(SrcID).Traductions(0))
                    End If
                    Dim SearchMenu As System.Windows.Forms.ToolStripItem = mnuSearch.DropDownItems.Add(SearchText, Nothing, AddressOf SearchClick)
                    SearchMenu.Tag = ConfigLoader.Config.Searches(SrcID).ID
                Next
        End Select

        Loading = False
    End Sub

#Region "Estetica - Resaltar los menus"
    ''' <summary>
    ''' These four mouse handlers swap the button background between the normal, hover and pressed
    ''' images and shade the parent while the pointer is over it. sender is used late-bound as the
    ''' button.
    ''' </summary>
    Private Sub bt_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btMaps.MouseDown, btInitial.MouseDown, btRequest.MouseDown, btRemove.MouseDown, btTools.MouseDown, btHelp.MouseDown
        sender.BackgroundImage = My.Resources.botonpresionado
    End Sub
    Private Sub bt_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles btMaps.MouseEnter, btInitial.MouseEnter, btRequest.MouseEnter, btRemove.MouseEnter, btTools.MouseEnter, btHelp.MouseEnter
        sender.BackgroundImage = My.Resources.botonhover
        sender.Parent.BackColor = Color.Gray
    End Sub
    Private Sub bt_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btMaps.MouseLeave, btInitial.MouseLeave, btRequest.MouseLeave, btRemove.MouseLeave, btTools.MouseLeave, btHelp.MouseLeave
        sender.BackgroundImage = My.Resources.boton
        sender.Parent.BackColor = Color.White
    End Sub
    Private Sub bt_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btMaps.MouseUp, btInitial.MouseUp, btRequest.MouseUp, btRemove.MouseUp, btTools.MouseUp, btHelp.MouseUp
        sender.BackgroundImage = My.Resources.botonhover
    End Sub
#End Region

#Region "Menus"

    Private Sub btMaps_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btMaps.Click
        ' Opens the drop-down menu near the bottom-right corner of the clicked button, 5 pixels
        ' inside it.
        cmsMaps.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)
    End Sub

    Private Sub btInitial_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btInitial.Click
        ' Zooms to the service's bounding box and fetches the background, then returns focus to
        ' the AutoCAD window, found by its title.
        GetBG_FullExtent()
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub
    Private Sub btRequest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btRequest.Click
        GetBG_ActualExtent()
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub
    Private Sub btRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btRemove.Click
        ClearBG()
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub
    Private Sub btTools_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btTools.Click
        CancelCommands()
        cmsTools.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)
    End Sub
    Private Sub btHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btHelp.Click
        cmsHelp.Show(sender, sender.DisplayRectangle.Right - 5, sender.DisplayRectangle.Bottom - 5)
    End Sub

    Private Sub mnuAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAdd.Click
        ' The assistant gets this control as OwnerTab and is shown modeless, so AutoCAD stays
        ' usable while it is open.
        Dim fa As New Asistant
        fa.OwnerTab = Me
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(fa)
    End Sub

    Private Sub mnuAddWMTS_Click(sender As Object, e As EventArgs) Handles mnuAddWMTS.Click
        Dim fa As New WMTSAsistant
        fa.OwnerTab = Me
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(fa)
    End Sub
    Private Sub mnuEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit.Click
        ' Only WMS and WMTS services open an editor. Any other type is reported as locked.
        If ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Type = OGCMaps.MapType.WMS Then
            ' MapChanged is hooked to FormClosed, so the background and labels are refreshed only
            ' after the editor closes.
            Dim fe As New MapEditor(ConfigLoader.Config.ActServiceID, ConfigLoader.Config.ActMapID)
            AddHandler fe.FormClosed, AddressOf MapChanged
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(fe)
        ElseIf ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Type = OGCMaps.MapType.WMTS Then
            Dim fe As New WMTSMapEditor(ConfigLoader.Config.ActServiceID, ConfigLoader.Config.ActMapID)
            AddHandler fe.FormClosed, AddressOf MapChanged
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(fe)
        Else
            MsgBox(ConfigLoader.Config.Lang.getText4Key("main.mapsmenu.lockedmap"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
        End If

    End Sub
    ''' <summary>
    ''' Runs when either map editor closes, and acts only on an OK result. If a background is shown,
    ''' it is removed, the current map's cache is cleared and the image is fetched again for the
    ''' current view. The combo handler is then called with Nothing arguments to refresh the
    ''' service, abstract and SRS labels from the edited map. The Boolean result is not used by the
    ''' event.
    ''' </summary>
    Private Function MapChanged(sender As Object, e As FormClosedEventArgs) As Boolean
        If sender.DialogResult = DialogResult.OK Then
            If HasMaps() Then
                getActiveDocMapGetter(Nothing, context).RemoveBG()
                ConfigLoader.Config.clearCurrentMapCache()
                getActiveDocMapGetter(Nothing, context).GetBG(False)
            End If
            cbMapas_SelectedIndexChanged(Nothing, Nothing)
        End If
        Return True
    End Function
    Private Sub mnuRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRemove.Click

        ' Locked maps cannot be removed. Unlocked ones are removed only after a Yes answer.
        If ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Maps.ItemById(ConfigLoader.Config.ActMapID).Locked Then

            MsgBox(ConfigLoader.Config.Lang.getText4Key("main.mapsmenu.lockedmap"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)

        ElseIf MsgBox(ConfigLoader.Config.Lang.getText4Key("main.mapsmenu.remove.msg"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, ConfigLoader.Config.AppName) = MsgBoxResult.Yes Then

            ' The background is cleared before the map is deleted, while the active IDs still name
            ' it. Reloading the combo and selecting index 0 then makes the first remaining map
            ' active through cbMapas_SelectedIndexChanged. With no maps left, nothing is selected.
            If HasMaps() Then ClearBG()

            ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Maps.DeleteById(ConfigLoader.Config.ActMapID)
            loadMapCombo()
            If cbMapas.Items.Count > 0 Then cbMapas.SelectedIndex = 0
        End If

    End Sub


    Private Sub mnuGoToCoordinates_Click(sender As Object, e As EventArgs) Handles mnuGoToCoordinates.Click
        ShowPnl(pnlGotoCoords)
    End Sub

    Private Sub SearchClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sub-items carry the search ID in Tag. The single top-level item has none, so IsNumeric
        ' fails and search 1 is used.
        If IsNumeric(sender.tag) Then
            CtlSearches1.Prepare(sender.tag)
        Else
            CtlSearches1.Prepare(1)
        End If
        ShowPnl(pnlSearches)
    End Sub

    Private Sub cbLangs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbLangs.SelectedIndexChanged
        ' The combo index is used as the row index of the languages table, which holds because
        ' Load added the items in row order. The config is saved only after Load has finished.
        ConfigLoader.Config.Lang = New Language(Language.getAvailables.Tables(0).Rows(cbLangs.SelectedIndex).Item("LangCode"))
        loadLang()
        cmsHelp.Hide()
        If Not Loading Then
            ConfigLoader.Config.Save()
        End If
    End Sub
    Private Sub cbIMAGEFRAME_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbIMAGEFRAME.SelectedIndexChanged
        ' Stores the chosen option, saves it and applies it at once to AutoCAD's IMAGEFRAME system
        ' variable, which controls whether image frames are displayed.
        ConfigLoader.Config.IMAGEFRAME = cbIMAGEFRAME.SelectedIndex
        ConfigLoader.Config.Save()
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("IMAGEFRAME", ConfigLoader.Config.IMAGEFRAME)
    End Sub

    Private Sub mnuAutoRequest_Click(sender As Object, e As EventArgs) Handles mnuAutoRequest.Click
        ' The item's current Checked state is copied into the config and saved immediately.
        ConfigLoader.Config.AutoRequest = mnuAutoRequest.Checked
        ConfigLoader.Config.Save()
    End Sub

    Private Sub mnuShowToolbar_Click(sender As Object, e As EventArgs) Handles mnuShowToolbar.Click
        ConfigLoader.Config.MostrarToolbar = mnuShowToolbar.Checked
        ' The toolbar or ribbon is shown or hidden at once, before the setting is saved.
        G_Irudia.ToolbarAndRibbonManager.ShowToolbarOrRibbon(ConfigLoader.Config.MostrarToolbar)
        ConfigLoader.Config.Save()
    End Sub
    Private Sub mnuProxyServer_Click(sender As Object, e As EventArgs) Handles mnuProxyServer.Click
        ShowPnl(pnlProxy)
    End Sub
    Friend Sub mnuIdentify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIdentify.Click
        ShowPnl(pnlIdentifications)
    End Sub
    Private Sub mnuTerrainProfile_Click(sender As Object, e As EventArgs) Handles mnuTerrainProfile.Click
        ShowPnl(pnlTerrain)
        ' ShowPnl does not cancel the profile when the terrain panel is the one shown. InitProfile
        ' therefore starts a fresh profile after the other tools have been cancelled.
        CtlTerrainProfile1.InitProfile()
    End Sub

    Private Sub mnuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Click
        OpenHelp()
    End Sub

    Public Sub OpenHelp()
        If ConfigLoader.Config.HelpURL.ToLower.StartsWith("http") Then
            Dim AssemblyVersion As String = Assembly.GetExecutingAssembly.GetName.Version.ToString()
            If ConfigLoader.Config.HelpURL.IndexOf("?") > 0 Then
                System.Diagnostics.Process.Start(OpenerStartInfo(ConfigLoader.Config.HelpURL.Replace("*", ConfigLoader.Config.Lang.LanguageCode) & "&giver=" & AssemblyVersion))
            Else
                System.Diagnostics.Process.Start(OpenerStartInfo(ConfigLoader.Config.HelpURL.Replace("*", ConfigLoader.Config.Lang.LanguageCode) & "?giver=" & AssemblyVersion))
            End If
        Else
            System.Diagnostics.Process.Start(OpenerStartInfo(ConfigLoader.Config.getMyPath & ConfigLoader.Config.HelpURL.Replace("*", ConfigLoader.Config.Lang.LanguageCode)))
        End If
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        If ConfigLoader.Config.AboutURL = "" Then
            'si no hay una web de inicio se cargar AboutBox
            Dim FA As New AboutBox
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(FA)
        Else
            'se hay una web se carga el navegador
            Dim AssemblyVersion As String = Assembly.GetExecutingAssembly.GetName.Version.ToString()
            ' Adds the assembly version as giver, joined with '&' or '?' by the same rule as
            ' OpenHelp. Unlike the help URL, no '*' is replaced here.
            If ConfigLoader.Config.AboutURL.IndexOf("?") > 0 Then
                System.Diagnostics.Process.Start(OpenerStartInfo(ConfigLoader.Config.AboutURL & "&giver=" & AssemblyVersion))
            Else
                System.Diagnostics.Process.Start(OpenerStartInfo(ConfigLoader.Config.AboutURL & "?giver=" & AssemblyVersion))
            End If
        End If
    End Sub
#End Region

#Region "Mapas"
    ''' <summary>
    ''' Each item is the map name, then 250 spaces, then '|' followed by 'mapID@serviceID', so the
    ''' IDs sit in the item text far to the right of the name. For example, an item with id '3@2'
    ''' splits at '|' into '3@2'. cbMapas_SelectedIndexChanged then splits that at '@' into map 3
    ''' and service 2.
    ''' </summary>
    Public Sub loadMapCombo()
        cbMapas.Items.Clear()
        For Each MapRow As DataRow In ConfigLoader.Config.Services.getAllMapsAsDataSet().Tables.Item(0).Rows
            cbMapas.Items.Add(MapRow.Item("name") & Space(250) & "|" & MapRow.Item("id"))
        Next
        ' cbMapas is Sorted, so an item's index is not its insertion order. The active map's
        ' index has to be found by matching the id after "|", once every item is in place.
        For c As Integer = 0 To cbMapas.Items.Count - 1
            ' Setting SelectedIndex fires cbMapas_SelectedIndexChanged. If no item matches the
            ' active IDs, nothing is selected and the labels keep their old values.
            If cbMapas.Items.Item(c).ToString.Split("|")(1) = ConfigLoader.Config.ActMapID & "@" & ConfigLoader.Config.ActServiceID Then cbMapas.SelectedIndex = c
        Next
    End Sub

    ''' <summary>
    ''' Makes the chosen map active and saves the config only when the map ID or service ID actually
    ''' changed. It then fills the service name, abstract and SRS labels. If a background is already
    ''' shown, it is removed and fetched again for the current view with the new map.
    ''' </summary>
    Private Sub cbMapas_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbMapas.SelectedIndexChanged
        Dim mapServiceIDs As String() = cbMapas.SelectedItem.ToString.Split("|")(1).Split("@")
        If Not ConfigLoader.Config.ActMapID = mapServiceIDs(0) Or Not ConfigLoader.Config.ActServiceID = mapServiceIDs(1) Then
            ConfigLoader.Config.ActMapID = mapServiceIDs(0)
            ConfigLoader.Config.ActServiceID = mapServiceIDs(1)
            ConfigLoader.Config.Save()
        End If

        Dim srv As OGCMaps.Service = ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID)
        lbService.Text = srv.Name
        lbAbstract.Text = srv.Abstract
        ' For an SRS with a colon, the part after the first colon picks a localized name. For
        ' example, 'EPSG:4326' reads key 'SRS.4326' and shows that text followed by ' /
        ' EPSG:4326'. An SRS without a colon is shown as is.
        If ConfigLoader.Config.ActMap.SRS.IndexOf(":") >= 0 Then
            lbSRS.Text = ConfigLoader.Config.Lang.getText4Key("SRS." & ConfigLoader.Config.ActMap.SRS.Split(":")(1)) & " / " & ConfigLoader.Config.ActMap.SRS
        Else
            lbSRS.Text = ConfigLoader.Config.ActMap.SRS
        End If

        If HasMaps() Then
            getActiveDocMapGetter(lbUpdatingBG, context).RemoveBG()
            GetBG_ActualExtent()
        End If
    End Sub

    ''' <summary>
    ''' Zooms the drawing to the active service's bounding box, then requests the background for
    ''' that new view.
    ''' </summary>
    Public Sub GetBG_FullExtent()
        Dim BBox As OGCConnections.BoundingBox = ConfigLoader.Config.getServiceBox
        Zooming.ZoomWindow(BBox.XMin, BBox.YMin, BBox.XMax, BBox.YMax)
        GetBG_ActualExtent()
    End Sub
    Public Sub GetBG_ActualExtent()
        ' Fetches the image for the current view, passing lbUpdatingBG and the captured context to
        ' the active document's map getter.
        getActiveDocMapGetter(lbUpdatingBG, context).GetBG(False)
    End Sub
    ''' <summary>
    ''' Drops the active document's map getter, then hides the updating label and hands focus back
    ''' to AutoCAD.
    ''' </summary>
    Public Sub ClearBG()
        G_Irudia.DocHandlers.RemoveMapGetter()

        lbUpdatingBG.Visible = False
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub


    ''' <summary>
    ''' Handles a coordinate entered in the go-to panel. The point is reprojected whenever its SRS
    ''' text differs from the active SRID text, for example SRS '4326' with an active SRID of 25830.
    ''' Equal texts skip the transform. The maps panel is then shown again and the view is centered
    ''' on the point.
    ''' </summary>
    Friend Sub GoToCoords(X As Double, Y As Double, SRS As String) Handles GoToCoords1.SearchMade
        Dim SearchX As Double = X
        Dim SearchY As Double = Y
        If Not SRS = ConfigLoader.Config.ActSRID.ToString() Or (SRS = "4326" And ConfigLoader.Config.ActSRID.ToString() = "84") Or (SRS = "84" And ConfigLoader.Config.ActSRID.ToString() = "4326") Then
            Dim CsP As New CSTransform.CSPoint(SearchX, SearchY, SRS)
            Dim ConfigSRS As String
            ' For a WMTS map, the target comes from the tile schema's Srs. The text after its last
            ' colon gets the prefix 'EPSG:', so 'urn:ogc:def:crs:EPSG::3857' becomes 'EPSG:3857'.
            ' Other maps use their SRS string as given.
            If ConfigLoader.Config.ActMap.GetType() Is GetType(OGCMaps.WMTS) Then
                Dim mySRS As String = TryCast(ConfigLoader.Config.ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
                ConfigSRS = "EPSG:" & mySRS.Substring(mySRS.LastIndexOf(":") + 1)
            Else
                ConfigSRS = ConfigLoader.Config.ActMap.SRS
            End If

            CsP = CsP.TransformToCS(ConfigSRS)
            SearchX = CsP.X
            SearchY = CsP.Y
        End If

        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)

        ShowPnl(pnlMaps)

        G_Irudia.Zooming.Center(SearchX, SearchY)
    End Sub

    ''' <summary>
    ''' Handles a search result given as two corner points. Both corners are reprojected to 'EPSG:'
    ''' plus the active SRID under the same SRS test as GoToCoords, then the view is zoomed to the
    ''' window they span. Unlike GoToCoords, the target is always built from ActSRID, also for WMTS
    ''' maps.
    ''' </summary>
    Private Sub CtlSearches1_SearchMade(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, SRS As String) Handles CtlSearches1.SearchMade
        Dim CS1 As New CSTransform.CSPoint(X1, Y1, SRS)
        Dim CS2 As New CSTransform.CSPoint(X2, Y2, SRS)

        If Not SRS = ConfigLoader.Config.ActSRID.ToString() Or (SRS = "4326" And ConfigLoader.Config.ActSRID.ToString() = "84") Or (SRS = "84" And ConfigLoader.Config.ActSRID.ToString() = "4326") Then
            CS1 = CS1.TransformToCS("EPSG:" & ConfigLoader.Config.ActSRID)
            CS2 = CS2.TransformToCS("EPSG:" & ConfigLoader.Config.ActSRID)
        End If

        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)

        ShowPnl(pnlMaps)

        G_Irudia.Zooming.ZoomWindow(CS1.X, CS1.Y, CS2.X, CS2.Y)

    End Sub

    ''' <summary>
    ''' Shared by the cancel events of the go-to, search and terrain controls. It goes back to the
    ''' maps panel and returns focus to AutoCAD.
    ''' </summary>
    Private Sub GoToCoords1_SearchCancelled() Handles GoToCoords1.SearchCancelled, CtlSearches1.SearchCancelled, CtlTerrainProfile1.ProfileCancelled
        ShowPnl(pnlMaps)
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub

    Private Sub ProxySettings1_OpEnd() Handles ProxySettings1.OpEnd
        ShowPnl(pnlMaps)
    End Sub
    Private Sub CtlIdentificationsManager1_IdentificationFinished() Handles CtlIdentificationsManager1.IdentificationFinished
        ShowPnl(pnlMaps)
        AppActivate(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Text)
    End Sub
    ''' <summary>
    ''' Shows the given panel and hides the other six. Showing the proxy panel reloads its settings
    ''' first. Any call that does not show the identification panel cancels identification, and any
    ''' call that does not show the terrain panel cancels the profile. Switching panels or
    ''' cancelling therefore always stops a running identification or terrain profile.
    ''' </summary>
    Private Sub ShowPnl(pnl As Panel)
        If pnl Is pnlMaps Then
            pnlMaps.Visible = True
        Else
            pnlMaps.Visible = False
        End If

        If pnl Is pnlGotoCoords Then
            pnlGotoCoords.Visible = True
        Else
            pnlGotoCoords.Visible = False
        End If

        If pnl Is pnlSearches Then
            pnlSearches.Visible = True
        Else
            pnlSearches.Visible = False
        End If

        If pnl Is pnlProxy Then
            ProxySettings1.LoadInfo()
            pnlProxy.Visible = True
        Else
            pnlProxy.Visible = False
        End If

        If pnl Is pnlLIDAR Then
            pnlLIDAR.Visible = True
        Else
            pnlLIDAR.Visible = False
        End If

        If pnl Is pnlIdentifications Then
            pnlIdentifications.Visible = True
        Else
            pnlIdentifications.Visible = False
            CtlIdentificationsManager1.CancelIdentification()
        End If

        If pnl Is pnlTerrain Then
            pnlTerrain.Visible = True
        Else
            pnlTerrain.Visible = False
            CtlTerrainProfile1.CancelProfile()
        End If
    End Sub


    ''' <summary>
    ''' The LIDAR panel needs no extra setup. Its cancel event returns to the maps panel through
    ''' LidarControl1_SearchCancelled.
    ''' </summary>
    Private Sub mnuGetLidarHeight_Click(sender As Object, e As EventArgs) Handles mnuGetLidarHeight.Click
        ShowPnl(pnlLIDAR)

    End Sub

    Private Sub LidarControl1_SearchCancelled() Handles LidarControl1.SearchCancelled
        ShowPnl(pnlMaps)
    End Sub

#End Region

End Class
