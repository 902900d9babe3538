' A two-step wizard dialog that connects to a WMTS service and adds one of its layers as a new
' active map. Step 1 lists the configured WMTS URLs (or takes a typed one), connects through
' btnConnect_Click, shows the service metadata, and registers a new URL as a service on first
' success. Step 2 fills the layer list from the connection held in CurConn; choosing a layer
' rebinds the format and tile matrix set combos. btNext2_Click stores the map, makes it active,
' saves the config and closes with OK.
Imports Internationalization
Imports OGCMaps
Imports OGCConnections

Public Class WMTSAsistant

#Region "Variables and properties"
    ''' <summary>
    ''' The form that opened the wizard; its map combo is reloaded after a map is added, so it must
    ''' be set before step 2 finishes.
    ''' </summary>
    Public OwnerTab As GMain

    ''' <summary>
    ''' The service the wizard is connected to; Nothing until a connect succeeds and reset to
    ''' Nothing when one fails. Every step 2 method reads it.
    ''' </summary>
    Private CurConn As OGCConnections.WMTSServiceInfo = Nothing
#End Region

    Public Sub New()
        InitializeComponent()
        ' btNext2_Click has no Handles clause, so this line is its only wiring; without it the
        ' step 2 button does nothing.
        AddHandler btNext2.Click, AddressOf btNext2_Click
    End Sub

    Private Sub Asistant_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' MinId keeps the lowest WMTS service id. Int32.MaxValue means no WMTS service was found.
        Dim MinId As Integer = System.Int32.MaxValue
        ' The services collection is indexed from 1 to Count here; only WMTS entries enter the
        ' combo.
        For i As Integer = 1 To ConfigLoader.Config.Services.Count
            If ConfigLoader.Config.Services.Item(i).Type = MapType.WMTS Then
                If ConfigLoader.Config.Services.Item(i).id < MinId Then
                    MinId = ConfigLoader.Config.Services.Item(i).id
                End If
                cbWMTS.Items.Add(ConfigLoader.Config.Services.Item(i).URL)
                ' Selecting the item as it is added leaves the active service preselected when it
                ' is a WMTS one.
                If ConfigLoader.Config.Services.Item(i).id = ConfigLoader.Config.ActServiceID Then
                    cbWMTS.SelectedIndex = cbWMTS.Items.Count - 1
                End If
            End If
        Next i
        If ConfigLoader.Config.Services.ItemById(ConfigLoader.Config.ActServiceID).Type = OGCMaps.MapType.WMTS Then
            loadInfo(ConfigLoader.Config.getConnection(ConfigLoader.Config.ActServiceID, OGCMaps.MapType.WMTS))
        Else
            If MinId < System.Int32.MaxValue Then
                ' With no active WMTS service, the combo shows the first listed URL while the
                ' details come from the service with the lowest id.
                Me.cbWMTS.Text = cbWMTS.Items(0).ToString
                loadInfo(ConfigLoader.Config.getConnection(MinId, OGCMaps.MapType.WMTS))
            End If
        End If
        Me.Text = ConfigLoader.Config.Lang.getText4Key("Asistant")
        ConfigLoader.Config.Lang.setTexts(Me, Nothing)
        Me.cbProxy.Enabled = False
        cbWMTS_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel1.Click, btCancel2.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub loadInfo(ByVal wmtsConnection As WMTSServiceInfo)
        ' On Nothing only the address label is cleared; the other fields keep whatever they showed
        ' before.
        If IsNothing(wmtsConnection) Then
            lbDireccion.Text = ""
            Exit Sub
        End If
        lbVersion.Text = wmtsConnection.Version
        tbTitle.Text = wmtsConnection.Title
        tbAbstract.Text = wmtsConnection.Abstract
        lbOrg.Text = wmtsConnection.ContactOrganization
        lbPerson.Text = wmtsConnection.ContactPerson
        lbPosition.Text = wmtsConnection.ContactPosition
        lbMail.Text = wmtsConnection.ContactElectronicMailAddress
        lbTel.Text = wmtsConnection.ContactVoiceTelephone
        lbFax.Text = wmtsConnection.ContactFacsimileTelephone
        lbDireccion.Text = wmtsConnection.Address
    End Sub

    Private Sub cbWMTS_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbWMTS.TextChanged
        ' The proxy choice is editable only for a URL not yet configured; known URLs use their
        ' saved UseProxy value.
        Me.cbProxy.Enabled = Not (cbWMTS.Items.Contains(cbWMTS.Text))
        If cbWMTS.SelectedIndex > -1 Then
            Me.cbProxy.Checked = ConfigLoader.Config.Services.ItemByURL(cbWMTS.Text).UseProxy
        Else
            ' A typed URL defaults to using the proxy; e.g. typing a new address enables the box
            ' and checks it.
            Me.cbProxy.Checked = True
        End If
    End Sub

    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' Proxy stays Nothing when the global proxy is off, so the checkbox only matters when a
        ' proxy is configured.
        Dim Proxy As OgcConnector.ProxySettings = Nothing
        If ConfigLoader.Config.UseProxy Then
            Proxy = New OgcConnector.ProxySettings
            Proxy.Enable = cbProxy.Checked
            Proxy.Server = ConfigLoader.Config.ProxyServer
            Proxy.Port = ConfigLoader.Config.ProxyPort
            Proxy.User = ConfigLoader.Config.ProxyUser
            Proxy.Pass = ConfigLoader.Config.ProxyPwd
            Proxy.BypassList = ""
        End If
        If Not (IsNothing(CurConn)) Then
            ' Returning here keeps an existing connection instead of reconnecting, which also
            ' makes the repeated call from TabPage2_Enter cheap.
            If CurConn.URL.ToLower = cbWMTS.Text Then
                Exit Sub
            End If
        End If
        Try
            CurConn = ConfigLoader.Config.WMTSConnections.getConnectionByURL(cbWMTS.Text, True, Proxy)
        Catch ex As Exception
            ' A thrown error and a Nothing result both leave CurConn empty and show the same
            ' message, so callers only test CurConn.
            CurConn = Nothing
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
            Exit Sub
        End Try
        If Not (IsNothing(CurConn)) Then
            Call loadInfo(CurConn)
            ' A URL not in the list is registered as a new WMTS service, saved with the current
            ' proxy choice, and added to and selected in the combo.
            If cbWMTS.SelectedIndex < 0 Then
                Dim wmtsId As Integer = ConfigLoader.Config.Services.Add(CurConn.Title, CurConn.Abstract, cbWMTS.Text, "WMTS", CurConn.Version)
                ConfigLoader.Config.Services.ItemById(wmtsId).UseProxy = Me.cbProxy.Checked
                ConfigLoader.Config.Services.Save()
                cbWMTS.Items.Add(cbWMTS.Text)
                cbWMTS.SelectedIndex = cbWMTS.Items.Count - 1
            End If
            ' Reached after every successful connect, whether or not the URL was newly registered.
            ConfigLoader.Config.WMTSConnections.Add(CurConn)
        Else
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.ConnectionError"), MsgBoxStyle.Exclamation, ConfigLoader.Config.AppName)
        End If
    End Sub

    Private Sub btNext1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btNext1.Click
        Try
            ' The connection result decides the move: with CurConn still Nothing the wizard stays
            ' on step 1 after the error box.
            btnConnect_Click(Nothing, Nothing)
            If Not (IsNothing(CurConn)) Then
                tcAsistant.SelectTab(1)
            End If
        Catch ex As Exception

        End Try
    End Sub

#Region "Paso 2 del asistente"

    Private Sub TabPage2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcAsistant.SelectedIndexChanged
        ' On the change of tab: Mono raises a tab page's Enter again on every focus move inside it.
        If tcAsistant.SelectedTab IsNot TabPage2 Then Exit Sub
        ' The tab can be picked directly without btNext1, so the connection is ensured here before
        ' the layers are read.
        btnConnect_Click(Nothing, Nothing)
        If Not (IsNothing(CurConn)) Then
            Call loadLayers()
        End If
    End Sub

    Private Sub loadLayers()
        Dim dt As New DataTable
        dt.Columns.Add("layer", "".GetType)
        For Each l As String In CurConn.GetLayers
            Dim row As DataRow = dt.NewRow
            row("layer") = l
            dt.Rows.Add(row)
        Next
        Me.rblLayersList.DataSource = dt
        Me.rblLayersList.DisplayMember = "layer"
        If rblLayersList.Items.Count > 0 Then
            ' Going through -1 makes sure the index really changes, so SelectedIndexChanged runs
            ' for the first row and fills the format and matrix combos.
            rblLayersList.SelectedIndex = -1
            rblLayersList.SelectedIndex = 0
        End If
    End Sub

    Private Sub rblLayersList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rblLayersList.SelectedIndexChanged
        If rblLayersList.SelectedIndex >= 0 Then
            ' The name follows the chosen layer unless the user typed their own: a name of "roads"
            ' that is itself a layer becomes "rivers" when rivers is picked, while "My map" stays.
            If String.IsNullOrEmpty(tbMapName.Text) OrElse CurConn.GetLayers.Contains(tbMapName.Text) Then
                tbMapName.Text = CType(rblLayersList.SelectedValue, DataRowView).Item("layer")
            End If
            'Modificar el valor el combobox del sistema de coordenadas y formato de imagen
            Dim dtLayerFormats As New DataTable
            dtLayerFormats.Columns.Add("format", "".GetType)
            For Each f As String In CurConn.GetLayerFormats(CType(rblLayersList.SelectedValue, DataRowView).Item("layer"))
                Dim row As DataRow = dtLayerFormats.NewRow
                row("format") = f
                dtLayerFormats.Rows.Add(row)
            Next
            Me.cbImageFormat.DataSource = dtLayerFormats
            Me.cbImageFormat.DisplayMember = "format"
            If cbImageFormat.Items.Count > 0 Then
                ' Same -1 then 0 step as for the layer list, so the first format is actually
                ' selected.
                cbImageFormat.SelectedIndex = -1
                cbImageFormat.SelectedIndex = 0
            End If
            Dim dtMatrixSet As New DataTable
            dtMatrixSet.Columns.Add("matrix", "".GetType)
            For Each m As String In CurConn.GetLayerTileMatrixes(CType(rblLayersList.SelectedValue, DataRowView).Item("layer"))
                Dim row As DataRow = dtMatrixSet.NewRow
                row("matrix") = m
                dtMatrixSet.Rows.Add(row)
            Next
            Me.cbSRS.DataSource = dtMatrixSet
            Me.cbSRS.DisplayMember = "matrix"
            If cbSRS.Items.Count > 0 Then
                cbSRS.SelectedIndex = -1
                cbSRS.SelectedIndex = 0
            End If
        Else
            ' With no layer chosen both dependent combos are emptied.
            cbImageFormat.DataSource = Nothing
            cbSRS.DataSource = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Adds the chosen layer, format and tile matrix set as a map of the connected service and
    ''' makes it the active map.
    ''' </summary>
    Private Sub btNext2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rblLayersList.SelectedIndex < 0 Or tbMapName.Text = "" Then
            MsgBox(ConfigLoader.Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, ConfigLoader.Config.AppName)
            Exit Sub
        End If
        ' The map belongs to the service whose stored URL matches the connected one.
        Dim Service As Service = ConfigLoader.Config.Services.ItemByURL(CurConn.URL)
        Dim Maps As WMTSMaps = Service.Maps
        Dim MapID As Integer = Maps.Add(tbMapName.Text, Service, CType(rblLayersList.SelectedValue, DataRowView).Item("layer"), _
                                        CType(cbImageFormat.SelectedValue, DataRowView).Item("format"), CType(cbSRS.SelectedValue, DataRowView).Item("matrix"))
        ' A refused name (already in the service) was reported by Add, and no map has this id.
        If IsNothing(Maps.ItemById(MapID)) Then Exit Sub

        ' The new map becomes the active one and the config is written before the owner's map list
        ' is reloaded and the dialog returns OK.
        ConfigLoader.Config.ActServiceID = Service.id
        ConfigLoader.Config.ActMapID = MapID
        ConfigLoader.Config.Save()
        OwnerTab.loadMapCombo()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

#End Region
End Class
