' Shows the add-in's commands either as a classic toolbar menu group or as a ribbon tab, depending
' on AutoCAD's MENUBAR system variable. ShowToolbarOrRibbon picks the path. With MENUBAR other
' than 1, it builds or re-translates the ribbon tab and hides the toolbars. With 1, it finds or
' loads the menu group and shows only the toolbar for the active language.
' AddIdentificationsToRibbon stores a list of IdentifyInfo and the identifications control, and
' the control's events keep a second panel of toggle buttons in step. Every ribbon button shares
' MyCmdHandler, which dispatches on CommandParameter and reads the module's aplyingChanges flag.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Friend Module ToolbarAndRibbonManager

    ''' <summary>
    ''' Set only by AddIdentificationsToRibbon; its events drive IdentificationCancelled and
    ''' IdentificationStart, and MyCmdHandler calls its ActivateInfo.
    ''' </summary>
    Private WithEvents _identControl As ctlIdentificationsManager = Nothing
    ''' <summary>
    ''' Kept so that LoadRibbon can still add the identification panel when the tab is created after
    ''' this list arrives.
    ''' </summary>
    Private _identifyInfos As List(Of IdentifyInfo) = Nothing
    ''' <summary>
    ''' Found or created by LoadRibbon; panel 0 holds the main buttons and panel 1, when present,
    ''' holds the identification toggles.
    ''' </summary>
    Private _tab As RibbonTab = Nothing
    ''' <summary>
    ''' True only while IdentificationStart sets toggle states, so that MyCmdHandler.Execute ignores
    ''' those changes.
    ''' </summary>
    Private aplyingChanges As Boolean = False

#Region "Display toolbars/ribbon panels"
    ''' <summary>
    ''' With MENUBAR at 0, for example, the ribbon path runs and the add-in's toolbars are hidden;
    ''' only a value of 1 uses toolbars.
    ''' </summary>
    Friend Sub ShowToolbarOrRibbon(Optional activateRibbon As Boolean = False)
        If Not Application.GetSystemVariable("MENUBAR") = 1 Then
            LoadRibbon(activateRibbon)
            HideAllBars()
        Else
            LoadToolbar(False)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing in toolbar mode. If the tab does not exist yet, AddIdentifyInfos returns
    ''' without acting and the stored list is used later by LoadRibbon.
    ''' </summary>
    Friend Sub AddIdentificationsToRibbon(identifyInfos As List(Of IdentifyInfo), identControl As ctlIdentificationsManager)
        If Application.GetSystemVariable("MENUBAR") <> 1 Then
            _identifyInfos = identifyInfos
            _identControl = identControl
            AddIdentifyInfos()
        End If
    End Sub
#End Region

#Region "Toolbar"
    ''' <summary>
    ''' Returning marks the single recursive call made after loading the menu file, so a group that
    ''' still cannot be found does not cause a second load.
    ''' </summary>
    Private Sub LoadToolbar(Optional Returning As Boolean = False)
        'Try to laod the previously save into a file toolbar
        Dim idx As Integer
        Dim toolbarsVisualized As Boolean = False

        For idx = 0 To Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups.Count - 1
            ' The test is case-insensitive through ToUpper, and the separator must appear after
            ' position 0, so "C:\App\ToolBar\G-Irudia_3.mns" matches.
            If (Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups.Item(idx).MenuFileName.ToUpper().IndexOf(IO.Path.DirectorySeparatorChar & "G-IRUDIA_3.") > 0) Then
                showLanguageToolBar(Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups.Item(idx))
                toolbarsVisualized = True
                Exit For
            End If
        Next

        'If there is no toolbar load it
        If Not toolbarsVisualized And (ConfigLoader.Config.MostrarToolbar) Then
            ' The .mns file is built only once, from the .mnt template. Each "~" becomes the
            ' install path with forward slashes plus "/ToolBar/"; for example, "C:\App" gives
            ' "C:/App/ToolBar/". An empty template writes nothing, but the load below is still
            ' attempted.
            If Not IO.File.Exists(IO.Path.Combine(getMyPath(), "ToolBar", "G-Irudia_3.mns")) Then
                Dim fileStr As String = GetFileContents(IO.Path.Combine(getMyPath(), "ToolBar", "G-Irudia_3.mnt"))
                If fileStr <> "" Then
                    Dim toolbarLocation As String = getMyPath().Replace("\", "/") & "/ToolBar/"
                    fileStr = fileStr.Replace("~", toolbarLocation)
                    SaveTextToFile(fileStr, IO.Path.Combine(getMyPath(), "ToolBar", "G-Irudia_3.mns"))
                End If
            End If

            ' The load is attempted even when the .mns file could not be written.
            Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups.Load(IO.Path.Combine(getMyPath(), "ToolBar", "G-Irudia_3.mns"))
            ' Repeats the scan so the freshly loaded group gets the per-language visibility
            ' applied by showLanguageToolBar.
            If Not Returning Then LoadToolbar(True)
        End If
    End Sub

    ''' <summary>
    ''' Late-bound on Object. A toolbar whose upper-cased name ends in "-" plus the language code,
    ''' e.g. "MAIN-EN" for ActLang "en", follows MostrarToolbar; every other toolbar in the group is
    ''' hidden.
    ''' </summary>
    Private Sub showLanguageToolBar(MenuGroup As Object)
        For idx = 0 To MenuGroup.Toolbars.Count - 1
            If MenuGroup.Toolbars.Item(idx).Name.ToUpper().EndsWith("-" & ConfigLoader.Config.ActLang.ToUpper()) Then
                MenuGroup.Toolbars.Item(idx).Visible = ConfigLoader.Config.MostrarToolbar
            Else
                MenuGroup.Toolbars.Item(idx).Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Used on the ribbon path. If reading MenuGroups throws, the exception is swallowed and
    ''' nothing is hidden.
    ''' </summary>
    Private Sub HideAllBars()
        Dim acmenu As Object = Nothing
        Try
            acmenu = Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups
        Catch ex As Exception
        End Try

        If Not IsNothing(acmenu) Then
            For idx As Integer = 0 To acmenu.Count - 1
                ' Same file-name test as LoadToolbar, so only the add-in's own group is touched.
                If (Autodesk.AutoCAD.ApplicationServices.Application.MenuGroups.Item(idx).MenuFileName.ToUpper().IndexOf(IO.Path.DirectorySeparatorChar & "G-IRUDIA_3.") > 0) Then
                    Dim grp As Object = acmenu.Item(idx)

                    For idx1 = 0 To grp.Toolbars.Count - 1
                        grp.Toolbars.Item(idx1).Visible = False
                    Next
                End If
            Next
        End If
    End Sub
#End Region

#Region "Ribbon"
    ''' <summary>
    ''' Looks in the "Toolbar" folder beside the assembly, built from its CodeBase with the "file:\"
    ''' prefix stripped; any failure returns Nothing, so the button simply shows no image.
    ''' </summary>
    Private Function getBitmap(fileName As String) As BitmapImage
        Try
            Dim appDirectory = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).Replace("file:\", "") & "\Toolbar\"
            getBitmap = GenericFunctions.LoadBitmapImage(appDirectory & fileName)
        Catch ex As Exception
            getBitmap = Nothing
        End Try
    End Function

    ''' <summary>
    ''' CommandParameter is the trimmed command text. MyCmdHandler's Select Case and LoadRibbon's
    ''' re-translation both match on it, so these strings must stay in step.
    ''' </summary>
    Private Function GetRibbonButton(command As String, smallIcon As String, bigIcon As String, title As String, content As String) As RibbonButton
        GetRibbonButton = New RibbonButton()
        GetRibbonButton.Id = "rb" & command
        GetRibbonButton.CommandParameter = command.Trim
        GetRibbonButton.ShowText = True
        GetRibbonButton.Text = title
        GetRibbonButton.Image = getBitmap(smallIcon)
        GetRibbonButton.LargeImage = getBitmap(bigIcon)
        GetRibbonButton.ShowImage = True
        GetRibbonButton.Size = RibbonItemSize.Large
        GetRibbonButton.ShowToolTipOnDisabled = True
        GetRibbonButton.CommandHandler = New MyCmdHandler()
        GetRibbonButton.Name = title
        GetRibbonButton.Description = content
        GetRibbonButton.Orientation = System.Windows.Controls.Orientation.Vertical
    End Function

    ''' <summary>
    ''' Does nothing while ComponentManager.Ribbon is Nothing, including the activation. When the
    ''' tab already exists, only texts are refreshed, so calling it again after a language change
    ''' re-translates without rebuilding.
    ''' </summary>
    Private Sub LoadRibbon(activateRibbon As Boolean)
        Dim ribbon As RibbonControl = ComponentManager.Ribbon
        If Not IsNothing(ribbon) Then
            _tab = ribbon.Tabs.FirstOrDefault(Function(aTab As RibbonTab) aTab.Id = "G-IRUDIA_TAB")
            If IsNothing(_tab) OrElse Not _tab.Id.Equals("G-IRUDIA_TAB", StringComparison.InvariantCultureIgnoreCase) Then
                _tab = New RibbonTab
                _tab.Tag = "G-Irudia"
                _tab.Title = "G-Irudia"
                _tab.Id = "G-IRUDIA_TAB"
                ribbon.Tabs.Add(_tab)

                'GENERAL TOOLBAR
                Dim MainSource = New RibbonPanelSource
                MainSource.Title = "G-Irudia"
                Dim MainPanel = New RibbonPanel
                MainPanel.Source = MainSource
                _tab.Panels.Add(MainPanel)
                'Icons
                MainSource.Items.Add(GetRibbonButton("G-Irudia", "paleta.ico", "paleta.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Description")))
                MainSource.Items.Add(GetRibbonButton("G-Irudia-GetFullBG", "inicial.ico", "inicial.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Description")))
                MainSource.Items.Add(GetRibbonButton("G-Irudia-GetBG", "obtener.ico", "obtener.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Description")))
                MainSource.Items.Add(GetRibbonButton("G-Irudia-ClearBG", "eliminar.ico", "eliminar.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Description")))
                MainSource.Items.Add(GetRibbonButton("G-Irudia-Help", "about.ico", "about.ico", ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Title"), ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Description")))

                ' Adds the identification panel only if AddIdentificationsToRibbon has already
                ' stored a non-empty list.
                AddIdentifyInfos()
            Else
                'Cambio traducción
                Dim aSource As RibbonPanelSource = _tab.Panels.ElementAt(0).Source
                For Each item As RibbonItem In aSource.Items
                    Dim aButton As RibbonButton = TryCast(item, RibbonButton)
                    If Not IsNothing(aButton) Then
                        Select Case aButton.CommandParameter
                            Case "G-Irudia"
                                aButton.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Title")
                                aButton.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.palette.Description")

                            Case "G-Irudia-GetFullBG"
                                aButton.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Title")
                                aButton.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.GetFullBG.Description")

                            Case "G-Irudia-GetBG"
                                aButton.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Title")
                                aButton.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.GetBG.Description")

                            Case "G-Irudia-ClearBG"
                                aButton.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Title")
                                aButton.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.ClearBG.Description")

                            Case "G-Irudia-Help"
                                aButton.Text = ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Title")
                                aButton.Description = ConfigLoader.Config.Lang.getText4Key("ribbon.Help.Description")
                        End Select
                    End If
                Next

                'IdentInfos traduction
                If _tab.Panels.Count > 1 Then
                    ' The panel's Tag holds the text key set in AddIdentifyInfos, so the title can
                    ' be looked up again in the new language.
                    aSource = _tab.Panels.ElementAt(1).Source
                    aSource.Title = ConfigLoader.Config.Lang.getText4Key(aSource.Tag)
                    For Each item As RibbonItem In aSource.Items
                        ' Every item of this panel is a RibbonRowPanel; the row breaks inside it
                        ' are skipped by the exact type test below.
                        For Each rowItem As RibbonItem In CType(item, RibbonRowPanel).Items
                            If rowItem.GetType Is GetType(RibbonToggleButton) Then
                                ' Tag holds the IdentifyInfo, whose IdentNames is indexed by the
                                ' language code.
                                CType(rowItem, RibbonToggleButton).Text = CType(rowItem.Tag, IdentifyInfo).IdentNames(ConfigLoader.Config.ActLang)
                            End If
                        Next
                    Next
                End If
            End If
            ' Runs after both creation and re-translation.
            If activateRibbon Then _tab.IsActive = True
        End If
    End Sub

    ''' <summary>
    ''' Needs the tab and a non-empty list. Toggles go into rows inside a second panel that is
    ''' appended to the tab.
    ''' </summary>
    Private Sub AddIdentifyInfos()
        If Not IsNothing(_tab) AndAlso Not IsNothing(_identifyInfos) AndAlso _identifyInfos.Count > 0 Then
            'IdentifyInfos toolbar
            Dim IdentSource = New RibbonPanelSource
            IdentSource.Tag = "ribbon.IdentifyInfosPnl"
            IdentSource.Title = ConfigLoader.Config.Lang.getText4Key(IdentSource.Tag)
            Dim IdentPanel = New RibbonPanel
            IdentPanel.Source = IdentSource
            _tab.Panels.Add(IdentPanel)
            Dim aRow = New RibbonRowPanel
            IdentSource.Items.Add(aRow)

            For Each ident In _identifyInfos
                ' Each toggle adds two items (itself and a row break), so a row holds three
                ' toggles; seven infos give rows of 3, 3 and 1.
                If aRow.Items.Count >= 6 Then
                    aRow = New RibbonRowPanel
                    IdentSource.Items.Add(aRow)
                End If
                Dim aRibbonIdent As RibbonToggleButton = New RibbonToggleButton
                aRibbonIdent.Id = "rbIdent" & ident.ID
                ' All toggles share "Ident"; Execute tests for the toggle type first, so it tells
                ' them apart by Tag instead.
                aRibbonIdent.CommandParameter = "Ident"
                aRibbonIdent.ShowText = True
                aRibbonIdent.Text = ident.IdentNames(ConfigLoader.Config.ActLang)
                aRibbonIdent.Image = ident.IconBitmapImage()
                aRibbonIdent.LargeImage = ident.IconBitmapImage()
                aRibbonIdent.ShowImage = True
                aRibbonIdent.Size = RibbonItemSize.Standard
                aRibbonIdent.CommandHandler = New MyCmdHandler()
                aRibbonIdent.Name = ident.IdentNames(ConfigLoader.Config.ActLang)
                aRibbonIdent.Orientation = System.Windows.Controls.Orientation.Horizontal
                aRibbonIdent.IsToolTipEnabled = False
                ' Tag carries the IdentifyInfo for Execute, for re-translation and for the Equals
                ' match in IdentificationStart.
                aRibbonIdent.Tag = ident
                aRow.Items.Add(aRibbonIdent)
                ' The break after each toggle stacks the toggles vertically within the row.
                aRow.Items.Add(New RibbonRowBreak)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every toggle in the identification panel, and exits when the tab has only the main
    ''' panel.
    ''' </summary>
    Private Sub IdentificationCancelled() Handles _identControl.IdentificationCancelled
        If _tab.Panels.Count < 2 Then Exit Sub
        'AltResult state off
        Dim aSource As RibbonPanelSource = _tab.Panels.ElementAt(1).Source
        For Each item As RibbonItem In aSource.Items
            For Each rowItem As RibbonItem In CType(item, RibbonRowPanel).Items
                If rowItem.GetType Is GetType(RibbonToggleButton) Then
                    CType(rowItem, RibbonToggleButton).IsChecked = False
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Selects the toggle whose Tag equals the started IdentifyInfo; IdentificationCancelled first
    ''' clears any other checked toggle.
    ''' </summary>
    Private Sub IdentificationStart(identInfo As IdentifyInfo) Handles _identControl.IdentificationStart
        ' Execute returns without acting while this flag is True, so clearing every toggle here
        ' and checking the matching one below cannot call ActivateInfo through MyCmdHandler.
        aplyingChanges = True
        IdentificationCancelled()
        'AltResult state on
        Dim aSource As RibbonPanelSource = _tab.Panels.ElementAt(1).Source
        For Each item As RibbonItem In aSource.Items
            For Each rowItem As RibbonItem In CType(item, RibbonRowPanel).Items
                If rowItem.GetType Is GetType(RibbonToggleButton) Then
                    ' The match uses IdentifyInfo.Equals, so it depends on how that type defines
                    ' equality.
                    If rowItem.Tag.Equals(identInfo) Then
                        CType(rowItem, RibbonToggleButton).IsChecked = True
                    End If
                End If
            Next
        Next
        ' Reset so that later user clicks reach Execute again.
        aplyingChanges = False
    End Sub
#End Region

    ''' <summary>
    ''' A new instance is created per button, yet all instances share the module's fields, so
    ''' behaviour depends only on the clicked item.
    ''' </summary>
    Private Class MyCmdHandler
        Implements System.Windows.Input.ICommand

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        ''' <summary>
        ''' Always True, and CanExecuteChanged is never raised, so the buttons are never disabled
        ''' through the command.
        ''' </summary>
        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Sub Execute(parameter As Object) Implements ICommand.Execute
            If Not aplyingChanges Then
                Dim aRibbonToggleButton As RibbonToggleButton = TryCast(parameter, RibbonToggleButton)
                ' Toggles are tested before plain buttons because a RibbonToggleButton is also a
                ' RibbonButton. A toggle that ends up unchecked clears the active identification.
                If Not IsNothing(aRibbonToggleButton) Then
                    If aRibbonToggleButton.IsChecked Then
                        _identControl.ActivateInfo(CType(aRibbonToggleButton.Tag, IdentifyInfo))
                    Else
                        _identControl.ActivateInfo(Nothing)
                    End If
                Else
                    Dim aRibbonButton As RibbonButton = TryCast(parameter, RibbonButton)
                    If Not IsNothing(aRibbonButton) Then
                        ' Read late-bound from the parameter object, which is the clicked ribbon
                        ' item itself.
                        Select Case parameter.CommandParameter
                            Case "G-Irudia"
                                G_Irudia.MyCommands.GIr()
                            Case "G-Irudia-GetFullBG"
                                G_Irudia.MyCommands.GetFullExtentBackground()
                            Case "G-Irudia-GetBG"
                                G_Irudia.MyCommands.GetBackground()
                            Case "G-Irudia-ClearBG"
                                G_Irudia.MyCommands.ClearBackground()
                            Case "G-Irudia-Help"
                                G_Irudia.MyCommands.ShowHelp()
                            ' Reached only by a plain RibbonButton carrying "Ident", because
                            ' toggles are handled in the branch above.
                            Case "Ident"
                                _identControl.ActivateInfo(CType(aRibbonButton.Tag, IdentifyInfo))
                            Case Else
                                ' Any CommandParameter outside the listed values shows this
                                ' warning instead of running a command.
                                MsgBox("Method '" & parameter.CommandParameter & "' not supported", MsgBoxStyle.Exclamation, "G-Irudia")
                        End Select
                    End If
                End If
            End If
        End Sub

    End Class
End Module
