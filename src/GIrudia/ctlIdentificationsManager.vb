' Builds a panel of identification buttons from an XML configuration and runs a point query (WMS
' GetFeatureInfo) for the checked one. The constructor reads the configuration into
' lstIdentifications, lays out one toggle-style radio button per entry and registers the same list
' with the ribbon. Checking a button asks for a point in the drawing, opens an OgcConnection and
' starts a background thread on a featureInfoResponse. Its result is marshalled back through the
' captured SynchronizationContext, shown as a modeless window, and then the timer starts the next
' pick. The gettingPoint and identifying flags and currentIdentButton carry the state between
' these steps, and CancelIdentification resets all of them.
Imports System.ComponentModel
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading
Imports System.Xml
Imports System.Xml.XPath
Imports CSTransform
Imports OgcConnector
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports OGCMaps
Imports ConfigLoader
Imports ConfigLoader.Config
Imports G_Irudia.MyCommands

Public Class ctlIdentificationsManager

    Public Event IdentificationFinished()
    Friend Event IdentificationStart(ByVal identInfo As IdentifyInfo)
    Friend Event IdentificationCancelled()

    Dim lstIdentifications As New List(Of IdentifyInfo)
    Dim currentIdentButton As RadioButton
    Dim lstInfoWindows As New List(Of featureInfoResponse)
    Dim gettingPoint As Boolean = False
    Dim identifying As Boolean = False
    ''' <summary>
    ''' Captured when the control is constructed, so FinishIdent later runs on that creating thread
    ''' rather than on the query thread.
    ''' </summary>
    Dim context As SynchronizationContext = SynchronizationContext.Current
    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' The configuration must be loaded first, because loadIdentificationButtons only builds
        ' buttons for entries already in lstIdentifications; the ribbon is left out while the
        ' control is open in the designer.
        LoadConfigFromURL()
        loadIdentificationButtons()

        If LicenseManager.UsageMode <> LicenseUsageMode.Designtime Then ToolbarAndRibbonManager.AddIdentificationsToRibbon(lstIdentifications, Me)

    End Sub

    Private Sub LoadConfigFromURL()
        ' Any exception ends the reading quietly, and identifications added before the failing
        ' node stay in the list.
        Try
            If Not String.IsNullOrEmpty(Config.IdentificationsConfigURL) Then
                Dim doc As XPathDocument = LoadXML(Config.IdentificationsConfigURL)
                Dim nav As XPathNavigator
                ' Create a navigator to query with XPath.
                nav = doc.CreateNavigator()
                nav.MoveToRoot()
                Dim nIterator As XPathNodeIterator
                ' Each identification element under the root becomes one IdentifyInfo, in document
                ' order, which is also the button order.
                nIterator = nav.Select("/identificationsconfiguration/identification")
                ' Loop through the selected list of nodes.
                While nIterator.MoveNext
                    loadIdentification(nIterator.Current)
                End While
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub loadIdentification(nav As XPathNavigator)
        Dim newIdent As New IdentifyInfo
        newIdent.ID = nav.SelectSingleNode("id").Value
        ' A relative icon address is read beside the configuration file.
        Dim iconUri As New Uri(New Uri(Config.IdentificationsConfigURL), nav.SelectSingleNode("icon").Value)
        newIdent.IconURL = If(iconUri.IsFile, iconUri.LocalPath, iconUri.AbsoluteUri)
        newIdent.URL = nav.SelectSingleNode("url").Value
        newIdent.Layers = nav.SelectSingleNode("layers").Value
        ' Every child node of title adds one caption keyed by its node name; the buttons look
        ' these up with ActLang, and a repeated key makes Add throw, which ends the whole load.
        Dim titleIterator As XPathNodeIterator = nav.Select("title/node()")
        While titleIterator.MoveNext
            newIdent.IdentNames.Add(titleIterator.Current.Name, " " & titleIterator.Current.Value)
        End While
        lstIdentifications.Add(newIdent)
    End Sub

    Private Sub loadIdentificationButtons()
        Dim xColumn As Integer = 0
        Dim yRow As Integer = 0

        Dim size As New Size(90, 23)
        Dim rdoButton As RadioButton

        Dim x As Integer
        Dim y As Integer

        ' Accepts a server certificate only when there are no policy errors, and limits later web
        ' requests to TLS 1.1 or 1.2; both settings are process-wide.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(se As Object, cert As X509Certificate, chain As X509Chain, sslerror As SslPolicyErrors) sslerror = SslPolicyErrors.None)
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12
        For Each identInfo As IdentifyInfo In lstIdentifications
            rdoButton = New RadioButton
            rdoButton.Appearance = Appearance.Button
            rdoButton.ImageList = ilIcons
            rdoButton.ImageAlign = ContentAlignment.MiddleLeft
            rdoButton.TextImageRelation = TextImageRelation.ImageBeforeText
            rdoButton.AutoSize = False
            rdoButton.Size = size
            rdoButton.FlatStyle = FlatStyle.Flat
            rdoButton.BackColor = Color.WhiteSmoke
            rdoButton.FlatAppearance.BorderColor = Color.LightGray
            rdoButton.FlatAppearance.CheckedBackColor = pnlAvailableIdentifications.BackColor
            rdoButton.Tag = identInfo
            ' If the icon cannot be loaded, the button shows the image list's "noicon" entry
            ' instead.
            Try
                Dim iconBmp As Bitmap = LoadBitmap(identInfo.IconURL)
                identInfo.IconBitmap = iconBmp
                ilIcons.Images.Add(identInfo.ID, iconBmp)
                ' By index: Mono's button painting reads an image list only through ImageIndex.
                rdoButton.ImageIndex = ilIcons.Images.IndexOfKey(identInfo.ID)
            Catch ex As Exception
                rdoButton.ImageIndex = ilIcons.Images.IndexOfKey("noicon")
            End Try
            Try
                ' A missing caption for the active language makes Item throw, and the
                ' identification ID becomes the label.
                rdoButton.Text = identInfo.IdentNames.Item(ActLang)
            Catch ex As Exception
                rdoButton.Text = identInfo.ID
            End Try
            rdoButton.Tag = identInfo
            ' Buttons are laid out in three columns; with a margin of 3 and a size of 90x23, the
            ' third button sits at x = 3 + 2*(90+3) = 189, and the fourth wraps to x = 3, y = 3 +
            ' 1*(23+3) = 29.
            x = rdoButton.Margin.Left + (xColumn * (rdoButton.Width + rdoButton.Margin.Left))
            y = rdoButton.Margin.Top + (yRow * (rdoButton.Height + rdoButton.Margin.Top))
            rdoButton.Location = New Point(x, y)
            If xColumn < 2 Then
                xColumn += 1
            Else
                xColumn = 0
                yRow += 1
            End If
            AddHandler rdoButton.CheckedChanged, AddressOf IdentChange
            pnlAvailableIdentifications.Controls.Add(rdoButton)

        Next
    End Sub

    ''' <summary>
    ''' Runs for both the button being checked and the one being unchecked, since buttons in one
    ''' panel exclude each other.
    ''' </summary>
    Private Sub IdentChange(ByVal sender As Object, ByVal e As EventArgs)
        Dim rdo As RadioButton = TryCast(sender, RadioButton)
        If rdo.Checked Then
            rdo.FlatAppearance.BorderColor = Color.Black
            rdo.Font = New Font(rdo.Font, FontStyle.Bold)
            currentIdentButton = rdo

            Dim identInfo As IdentifyInfo = TryCast(currentIdentButton.Tag, IdentifyInfo)
            ' An identification with no URL of its own queries the active map, which only works
            ' for a WMS map with at least one queryable layer.
            If String.IsNullOrEmpty(identInfo.URL) Then
                If Config.Services.ItemById(Config.ActServiceID).Type = MapType.WMS Then
                    If DirectCast(ActMap, WMS).Layers.GetNamesAsListForFeatureInfo.Count = 0 Then
                        MsgBox(Lang.getText4Key("FeatureInfo.ERROR.MapNotQueryable"), MsgBoxStyle.Exclamation, AppName)
                        ' Unchecking here raises CheckedChanged again, and that nested call
                        ' restores the regular font and grey border.
                        rdo.Checked = False
                    Else
                        StartIdentification()
                    End If
                Else
                    MsgBox(Lang.getText4Key("FeatureInfo.ERROR.MapNotQueryable"), MsgBoxStyle.Exclamation, AppName)
                    rdo.Checked = False
                    CancelIdentification()
                End If
            Else
                StartIdentification()
            End If
        Else
            rdo.Font = New Font(rdo.Font, FontStyle.Regular)
            rdo.FlatAppearance.BorderColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Brings the main window forward so the point pick takes place in the drawing; while a pick is
    ''' pending, a second call skips picking and only raises IdentificationStart.
    ''' </summary>
    Private Sub StartIdentification()
        AppActivate(Application.MainWindow.Text)
        If Not gettingPoint Then
            gettingPoint = True
            Dim point As CSPoint = GetPoint.getPoint(Lang.getText4Key("FeatureInfo.SelectPoint"))
            gettingPoint = False

            ' A returned point of exactly (0,0) counts as no pick: the current button is released
            ' and the repeat loop ends.
            If Not point.X = 0 Or Not point.Y = 0 Then
                ' Unless chkNewWindow is checked, result windows from earlier queries are closed
                ' before the new one opens.
                If Not chkNewWindow.Checked Then
                    CloseAllInfoWindows()
                End If
                Dim identInfo As IdentifyInfo = TryCast(currentIdentButton.Tag, IdentifyInfo)
                If Not IsNothing(identInfo) Then
                    If String.IsNullOrEmpty(identInfo.URL) Then
                        lbConectingService.Visible = True
                        ' DoEvents lets the "connecting" label paint before the connection call
                        ' blocks this thread.
                        System.Windows.Forms.Application.DoEvents()
                        Dim OGCCon As OgcConnection = CType(Config.getConnection(Config.ActServiceID, MapType.WMS), OgcConnection)
                        lbConectingService.Visible = False
                        System.Windows.Forms.Application.DoEvents()
                        DoIdent(OGCCon, String.Join(",", DirectCast(ActMap, WMS).Layers.GetNamesAsListForFeatureInfo.ToArray), point.X, point.Y)
                    Else
                        lbConectingService.Visible = True
                        System.Windows.Forms.Application.DoEvents()
                        Dim OGCCon As OgcConnection = GetConnectionByURL(identInfo.URL)
                        lbConectingService.Visible = False
                        System.Windows.Forms.Application.DoEvents()
                        DoIdent(OGCCon, identInfo.Layers, point.X, point.Y)
                    End If
                End If
            Else
                If Not IsNothing(currentIdentButton) Then
                    currentIdentButton.Checked = False
                    currentIdentButton = Nothing
                End If
            End If
        End If

        If Not IsNothing(currentIdentButton) Then RaiseEvent IdentificationStart(TryCast(currentIdentButton.Tag, IdentifyInfo))
    End Sub

    ''' <summary>
    ''' Proxy settings are built only when the configuration enables a proxy; otherwise Nothing is
    ''' passed to the connection lookup.
    ''' </summary>
    Private Function GetConnectionByURL(ByVal URL As String) As OgcConnection
        Dim proxy As OgcConnector.ProxySettings = Nothing
        If Config.UseProxy Then
            proxy = New OgcConnector.ProxySettings
            proxy.Enable = True
            proxy.Server = Config.ProxyServer
            proxy.Port = Config.ProxyPort
            proxy.User = Config.ProxyUser
            proxy.Pass = Config.ProxyPwd
            proxy.BypassList = Config.Services.getProxyBypassList
        End If

        Return Config.WMSConnections.getConnectionByURL(URL, True, proxy)
    End Function
    ''' <summary>
    ''' Picks the response format from the server's GetFeatureInfo formats in the order text/xml,
    ''' text/html, text/plain, and otherwise takes the first listed format.
    ''' </summary>
    Private Function getInfoFormat(ByVal OGCCon As OgcConnection, UseGML As Boolean) As String

        If OGCCon.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.Getfeatureinfo).Formats.Contains("text/xml") Then
            Return "text/xml"
        Else
            If OGCCon.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.Getfeatureinfo).Formats.Contains("text/html") Then
                Return "text/html"
            Else
                If OGCCon.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.Getfeatureinfo).Formats.Contains("text/plain") Then
                    Return "text/plain"
                Else
                    Return OGCCon.Capabilities.Capability.Request.Operations.Item(OgcConnector.Capabilities.OperationName.Getfeatureinfo).Formats(0)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Prefers the service exception formats XML, in-image and blank in that order, and otherwise
    ''' takes the first one the server lists.
    ''' </summary>
    Private Function getExceptionFormat(ByVal OGCCon As OgcConnection) As String
        If OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_xml") Then
            Return "application/vnd.ogc.se_xml"
        Else
            If OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_inimage") Then
                Return "application/vnd.ogc.se_inimage"
            Else
                If OGCCon.Capabilities.Capability.ExceptionFormats.Contains("application/vnd.ogc.se_blank") Then
                    Return "application/vnd.ogc.se_blank"
                Else
                    Return OGCCon.Capabilities.Capability.ExceptionFormats(0)
                End If
            End If
        End If
    End Function

    Private Sub DoIdent(ByVal Connection As OgcConnection, ByVal IdentLayers As String, ByVal LocationX As Double, ByVal LocationY As Double)
        Try
            ' A missing connection or an empty layer list ends the query without any message.
            If IsNothing(Connection) Then Exit Sub
            If String.IsNullOrEmpty(IdentLayers) Then Exit Sub 'No queryables layers for this map

            Dim gFI As New getFeatureInfo(Connection)

            gFI.Info_Format = getInfoFormat(Connection, True)
            gFI.Exceptions_Format = getExceptionFormat(Connection)

            gFI.Query_Layers.Add("~")

            ' The request box is the service's bounding box in the active SRID, and the image size
            ' is the AutoCAD window size from SCREENSIZE.
            Dim viewExtent As New ExtensionPeticion(Config.WMSConnections.getBoundingBoxByURL(Connection.Url.ToLower, CStr(ActSRID), Nothing), ActSRID)

            Dim acadWindowSize As Point2d = CType(Application.GetSystemVariable("SCREENSIZE"), Point2d)
            gFI.Height = CInt(acadWindowSize.Y)
            gFI.Width = CInt(acadWindowSize.X)
            gFI.Feature_Count = 1
            gFI.BBox.MinX = viewExtent.Box.XMin
            gFI.BBox.MinY = viewExtent.Box.YMin
            gFI.BBox.MaxX = viewExtent.Box.XMax
            gFI.BBox.MaxY = viewExtent.Box.YMax
            If ActMap.[GetType] Is GetType(OGCMaps.WMTS) Then
                gFI.BBox.SRS = TryCast(ActMap, OGCMaps.WMTS).tileSource.Schema.Srs
                ' A WMTS schema SRS keeps only the code after its last colon, so a value ending in
                ' "::3857" is sent as "EPSG:3857".
                gFI.BBox.SRS = "EPSG:" & gFI.BBox.SRS.Substring(gFI.BBox.SRS.LastIndexOf(":") + 1)
            Else
                gFI.BBox.SRS = ActMap.SRS
            End If
            ' Maps the picked world point to pixels; with XMin 100, XMax 300 and a width of 800, X
            ' 150 gives (150-100)*(800/200) = 200, while the Y axis is flipped, so YMax 500, YMin
            ' 300, height 600 and Y 450 give (500-450)*3 = 150.
            gFI.X_Pix = CInt((LocationX - viewExtent.Box.XMin) * (acadWindowSize.X / (viewExtent.Box.XMax - viewExtent.Box.XMin)))
            gFI.Y_Pix = CInt((viewExtent.Box.YMax - LocationY) * (acadWindowSize.Y / (viewExtent.Box.YMax - viewExtent.Box.YMin)))

            Dim ident_Layers As String() = IdentLayers.Split({","}, StringSplitOptions.None)
            Dim QueryLayers As List(Of String) = New List(Of String)
            For k As Integer = 0 To ident_Layers.Length - 1
                QueryLayers.Add(ident_Layers(k))
            Next
            Dim gfI_Dialog As New featureInfoResponse(gFI, QueryLayers, True)
            AddHandler gfI_Dialog.WindowClosed, AddressOf IdentWindowClosed
            AddHandler gfI_Dialog.IdentFinished, AddressOf IdentEnded

            lbIdentifying.Visible = True

            ' The button panel and the new-window option stay disabled until FinishIdent or
            ' CancelIdentification enables them again.
            chkNewWindow.Enabled = False
            pnlAvailableIdentifications.Enabled = False
            identifying = True
            ' The query runs on its own thread so the interface stays responsive; IdentFinished is
            ' handled by IdentEnded.
            Dim t As New Thread(AddressOf gfI_Dialog.DoNewIdent)
            t.Start()
        Catch ex As Exception
            MsgBox(Lang.getText4Key("FeatureInfo.ERROR.QueryError"), MsgBoxStyle.Exclamation, AppName)
        End Try
    End Sub
    Private Sub IdentEnded(ByVal gfIDialog As featureInfoResponse)
        ' Send blocks the query thread until FinishIdent has finished on the context's thread.
        context.Send(New SendOrPostCallback(AddressOf FinishIdent), gfIDialog)
    End Sub
    Private Sub FinishIdent(ByVal gfIDialog As featureInfoResponse)
        ' When CancelIdentification has already cleared identifying, a result that arrives late is
        ' not shown.
        If identifying Then
            identifying = False
            If gfIDialog.WasOK Then
                gfIDialog.ShowIdentResult()
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(gfIDialog)
                lstInfoWindows.Add(gfIDialog)
                ' A successful result starts the timer, whose Tick asks for the next point, so
                ' querying repeats until the pick is abandoned or cancelled.
                timRepeat.Enabled = True
            Else
                MsgBox(gfIDialog.StatusMessage, MsgBoxStyle.Exclamation, AppName)
                gfIDialog.Dispose()
            End If
            lbIdentifying.Visible = False
            chkNewWindow.Enabled = True
            pnlAvailableIdentifications.Enabled = True
        End If
    End Sub

    Private Sub timRepeat_Tick(sender As Object, e As EventArgs) Handles timRepeat.Tick
        ' Stops the timer first so that each successful result leads to exactly one new pick.
        timRepeat.Enabled = False
        StartIdentification()
    End Sub
    Private Sub IdentWindowClosed(ByVal sender As featureInfoResponse)
        If lstInfoWindows.Contains(sender) Then lstInfoWindows.Remove(sender)
    End Sub

    ''' <summary>
    ''' Nothing means finishing identification; otherwise the button whose Tag is the given
    ''' IdentifyInfo gets checked, and its CheckedChanged starts the query.
    ''' </summary>
    Friend Sub ActivateInfo(ByVal identInfo As IdentifyInfo)
        If IsNothing(identInfo) Then
            btFinish_Click(Nothing, Nothing)
        Else
            For Each ctrl As Control In pnlAvailableIdentifications.Controls
                If ctrl.GetType Is GetType(RadioButton) Then
                    Dim rdo As RadioButton = TryCast(ctrl, RadioButton)
                    If rdo.Tag.Equals(identInfo) Then
                        myMain.mnuIdentify_Click(Nothing, Nothing)
                        rdo.Checked = True
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub CloseAllInfoWindows()
        'Close all info windows
        For n As Integer = lstInfoWindows.Count - 1 To 0 Step -1
            lstInfoWindows.Item(n).Close()
        Next
    End Sub
    Private Sub btFinish_Click(sender As Object, e As EventArgs) Handles btFinish.Click
        CancelIdentification()
        RaiseEvent IdentificationFinished()
    End Sub

    ''' <summary>
    ''' Puts every flag and control back in its idle state; a point pick that is still pending is
    ''' ended by sending Escape to the active document.
    ''' </summary>
    Public Sub CancelIdentification()
        If Not IsNothing(currentIdentButton) Then
            currentIdentButton.Checked = False
            currentIdentButton = Nothing
        End If
        identifying = False
        lbConectingService.Visible = False
        lbIdentifying.Visible = False
        chkNewWindow.Enabled = True
        pnlAvailableIdentifications.Enabled = True
        If gettingPoint Then Application.DocumentManager.MdiActiveDocument.SendStringToExecute(ChrW(Keys.Escape), False, True, False)
        CloseAllInfoWindows()
        RaiseEvent IdentificationCancelled()
    End Sub
    ''' <summary>
    ''' Each time the finish button's text changes, every button is relabelled for ActLang, using
    ''' the same fallback to ID as when the buttons were built; a button without a Tag gets the
    ''' "Identifications.onmap" text.
    ''' </summary>
    Private Sub btFinish_TextChanged(sender As Object, e As EventArgs) Handles btFinish.TextChanged
        For Each rdoButton As RadioButton In pnlAvailableIdentifications.Controls
            If Not IsNothing(rdoButton.Tag) Then
                Try
                    rdoButton.Text = TryCast(rdoButton.Tag, IdentifyInfo).IdentNames.Item(ActLang)
                Catch ex As Exception
                    rdoButton.Text = TryCast(rdoButton.Tag, IdentifyInfo).ID
                End Try
            Else
                rdoButton.Text = Lang.getText4Key("Identifications.onmap")
            End If
        Next
    End Sub
End Class
