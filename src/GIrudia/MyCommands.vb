Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows

''' <summary>
''' The start: AutoCAD calls Initialize when the dll is loaded, and the commands below are the
''' command parameters of the ribbon and toolbar buttons.
''' </summary>
Public Class MyCommands
    Implements IExtensionApplication

    ''' <summary>
    ''' The palette's control, Nothing until the palette is first shown.
    ''' </summary>
    Public Shared myMain As GMain
    Private Shared myPalette As PaletteSet

    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ConfigLoader.Config.LoadConfig()
        ToolbarAndRibbonManager.ShowToolbarOrRibbon()
        For Each Doc As Document In Core.Application.DocumentManager
            HookDocument(Doc)
        Next
        AddHandler Core.Application.DocumentManager.DocumentCreated, Sub(o, e) HookDocument(e.Document)
        AddHandler Core.Application.DocumentManager.DocumentToBeDestroyed, AddressOf DocumentToBeDestroyed
    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate
    End Sub

    Private Shared Sub HookDocument(Doc As Document)
        AddHandler Doc.CommandEnded, AddressOf DocHandlers.cmdEnded
        AddHandler Doc.Editor.PointMonitor, AddressOf DocHandlers.cmdPointed
        AddHandler Doc.ViewChanged, AddressOf DocHandlers.viewChanged
    End Sub

    Private Shared Sub DocumentToBeDestroyed(o As Object, e As DocumentCollectionEventArgs)
        RemoveHandler e.Document.CommandEnded, AddressOf DocHandlers.cmdEnded
        RemoveHandler e.Document.Editor.PointMonitor, AddressOf DocHandlers.cmdPointed
        RemoveHandler e.Document.ViewChanged, AddressOf DocHandlers.viewChanged
    End Sub

    <CommandMethod("G-Irudia")>
    Public Shared Sub GIr()
        If IsNothing(myPalette) Then
            myMain = New GMain
            myPalette = New PaletteSet(ConfigLoader.Config.AppName)
            myPalette.Add(ConfigLoader.Config.AppName, myMain)
            myPalette.Visible = True
            ' Once shown, the control is scaled to the screen's font; the palette's frame comes around it.
            myPalette.Size = New Drawing.Size(myMain.PreferredSize.Width + 16, myMain.PreferredSize.Height + 40)
        End If
        myPalette.Visible = True
    End Sub

    <CommandMethod("G-Irudia-GetFullBG")>
    Public Shared Sub GetFullExtentBackground()
        ' The background getter reports on the palette's "updating" label, so the palette is
        ' made first.
        If IsNothing(myMain) Then GIr()
        myMain.GetBG_FullExtent()
    End Sub

    <CommandMethod("G-Irudia-GetBG")>
    Public Shared Sub GetBackground()
        If IsNothing(myMain) Then GIr()
        myMain.GetBG_ActualExtent()
    End Sub

    <CommandMethod("G-Irudia-ClearBG")>
    Public Shared Sub ClearBackground()
        If IsNothing(myMain) Then
            DocHandlers.RemoveMapGetter()
        Else
            myMain.ClearBG()
        End If
    End Sub

    <CommandMethod("G-Irudia-Help")>
    Public Shared Sub ShowHelp()
        If IsNothing(myMain) Then GIr()
        myMain.OpenHelp()
    End Sub
End Class
