Imports ConfigLoader

''' <summary>
''' A dialog that edits one WMTS map of a service: its name, its image format and its tile matrix
''' set, which is kept in the map's SRS. The constructor fills the two lists from what the service's
''' connection offers for the map's layer and selects the map's current values. It translates the
''' texts and, for a locked map, disables every field and the Next button, so only Cancel closes it.
''' Next checks that all three are given, writes them to the map, saves the service's maps, reloads
''' the services and closes with OK.
''' </summary>
Public Class WMTSMapEditor
    Private CurService As OGCMaps.Service
    Private CurMap As OGCMaps.WMTS

    ''' <summary>
    ''' The format and tile matrix set lists are those the service offers for the map's layer.
    ''' </summary>
    Public Sub New(ByVal ServiceID As Integer, ByVal MapID As Integer)
        InitializeComponent()

        Dim CurConn As OGCConnections.WMTSServiceInfo = Config.getConnection(ServiceID, OGCMaps.MapType.WMTS)
        CurService = Config.Services.ItemById(ServiceID)
        CurMap = CurService.Maps.ItemById(MapID)

        tbMapName.Text = CurMap.Name
        lbLayer.Text = CurMap.LayerName
        cbImageFormat.Items.AddRange(CurConn.GetLayerFormats(CurMap.LayerName).ToArray)
        ' When the stored format is not among the offered ones, nothing stays selected and Next
        ' asks for a choice.
        cbImageFormat.SelectedItem = CurMap.ImageFormat
        cbSRS.Items.AddRange(CurConn.GetLayerTileMatrixes(CurMap.LayerName).ToArray)
        cbSRS.SelectedItem = CurMap.SRS

        Text = Config.Lang.getText4Key("Editor")
        Config.Lang.setTexts(Me, Nothing)

        If CurMap.Locked Then
            tbMapName.Enabled = False
            cbImageFormat.Enabled = False
            cbSRS.Enabled = False
            btNext2.Enabled = False
            MsgBox(Config.Lang.getText4Key("main.mapsmenu.lockedmap"))
        End If
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel2.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub btNext2_Click(sender As Object, e As EventArgs) Handles btNext2.Click
        ' The check reads the combos' selected indexes, so a matrix set or format must be picked
        ' from the lists, not typed.
        If tbMapName.Text = "" Or cbImageFormat.SelectedIndex < 0 Or cbSRS.SelectedIndex < 0 Then
            MsgBox(Config.Lang.getText4Key("Asistant.ERROR.NoMapInfo"), MsgBoxStyle.Information, Config.AppName)
            Exit Sub
        End If
        CurMap.Name = tbMapName.Text
        CurMap.ImageFormat = cbImageFormat.SelectedItem
        CurMap.SRS = cbSRS.SelectedItem
        ' The service's whole map list is saved, not only the edited map.
        CurService.Maps.Save()
        ' Reloading drops the map's tile source, read for the old format and matrix set.
        Config.LoadServices()
        DialogResult = DialogResult.OK
        Close()
    End Sub
End Class
