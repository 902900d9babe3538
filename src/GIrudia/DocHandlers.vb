' Keeps one MapGettingFunctions per drawing in that document's UserData, under a key built from
' the configured app name, and lets AutoCAD event handlers start background map requests through
' it. The command, pointer and view handlers act only when AutoRequest is on and only when the
' sender's getter is the same object as the active document's getter. cmdEnded reacts to two
' command names, and cmdPointed compares the layout, view size and box with values stored on the
' getter. viewChanged hands its work to a shared 500 ms timer whose tick fetches once the mouse
' buttons are released. Handler exceptions are only printed to debug output.
Imports System.Threading
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Core
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Microsoft.VisualBasic.MsgBoxStyle
Module DocHandlers
    ''' <summary>
    ''' The timer and its captured document are shared by all drawings, so at most one deferred
    ''' fetch is pending at a time.
    ''' </summary>
    Private tmr As System.Windows.Forms.Timer = Nothing
    Private tmrDoc As Object
    ''' <summary>
    ''' GetAsyncKeyState returns nonzero while the key is down, so tmrTick takes zero as "released".
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Long) As Integer

    Public Function getActiveDocMapGetter(lbUpdating As Label, context As SynchronizationContext) As MapGettingFunctions
        Return getDocMapGetter(lbUpdating, Core.Application.DocumentManager.MdiActiveDocument, context)
    End Function
    ''' <summary>
    ''' A getter is created only when a label is supplied; the handlers pass Nothing, so they never
    ''' create one. A missing Hashtable key returns Nothing, which the handlers test for.
    ''' </summary>
    Public Function getDocMapGetter(lbUpdating As Label, Doc As Document, context As SynchronizationContext) As MapGettingFunctions
        If Not Doc.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter") AndAlso Not IsNothing(lbUpdating) Then Doc.UserData.Add(ConfigLoader.Config.AppName & "-MapGetter", New MapGettingFunctions(Doc, lbUpdating, context))

        Return CType(Doc.UserData(ConfigLoader.Config.AppName & "-MapGetter"), MapGettingFunctions)
    End Function
    ''' <summary>
    ''' Disposes the stored getter before dropping the entry; afterwards HasMaps is False and the
    ''' handlers do nothing for this drawing.
    ''' </summary>
    Public Sub RemoveMapGetter()
        If Core.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter") Then
            CType(Core.Application.DocumentManager.MdiActiveDocument.UserData(ConfigLoader.Config.AppName & "-MapGetter"), MapGettingFunctions).Dispose()
            Core.Application.DocumentManager.MdiActiveDocument.UserData.Remove(ConfigLoader.Config.AppName & "-MapGetter")
        End If
    End Sub
    Public Function HasMaps() As Boolean
        Return Core.Application.DocumentManager.MdiActiveDocument.UserData.ContainsKey(ConfigLoader.Config.AppName & "-MapGetter")
    End Function
    Public Sub ShowMessage(Message As String)
        Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(Message)
    End Sub
    Public Sub cmdEnded(o As Object, e As CommandEventArgs)
        If Not ConfigLoader.Config.AutoRequest Then Exit Sub
        ' Equal getters mean the event came from the active drawing; events from background
        ' drawings, or drawings without a getter, are ignored.
        Dim activeMapGetter As MapGettingFunctions = DocHandlers.getActiveDocMapGetter(Nothing, SynchronizationContext.Current)
        Dim docMapGetter As MapGettingFunctions = DocHandlers.getDocMapGetter(Nothing, CType(o, Document), SynchronizationContext.Current)
        If Not IsNothing(activeMapGetter) AndAlso Not IsNothing(docMapGetter) Then
            If activeMapGetter.Equals(docMapGetter) Then
                Try
                    ' Only ZOOM and MAPUICMDPICKSET trigger a refetch; other commands leave the
                    ' background as it is.
                    If e.GlobalCommandName = "ZOOM" Or e.GlobalCommandName = "MAPUICMDPICKSET" Then docMapGetter.GetBG(True)
                Catch ex As System.Exception
                    Debug.Print(ex.Message)
                End Try
            End If
        End If
    End Sub
    Public Sub cmdPointed(o As Object, e As PointMonitorEventArgs)
        If Not ConfigLoader.Config.AutoRequest Then Exit Sub
        Dim activeMapGetter As MapGettingFunctions = DocHandlers.getActiveDocMapGetter(Nothing, SynchronizationContext.Current)
        Dim docMapGetter As MapGettingFunctions = DocHandlers.getDocMapGetter(Nothing, CType(o, Editor).Document, SynchronizationContext.Current)
        If Not IsNothing(activeMapGetter) AndAlso Not IsNothing(docMapGetter) Then
            If activeMapGetter.Equals(docMapGetter) Then
                Try
                    ' On an unchanged paper layout, CVPORT 1 means the cursor is in paper space
                    ' itself rather than inside a viewport, so nothing is fetched. A layout switch
                    ' only records the new name and then goes on to the extent check.
                    If activeMapGetter.oldSpace = LayoutManager.Current.CurrentLayout Then
                        If Not String.Equals(activeMapGetter.oldSpace, "model", StringComparison.InvariantCultureIgnoreCase) Then
                            If Core.Application.GetSystemVariable("CVPORT") = 1 Then Exit Sub
                        End If
                    Else : activeMapGetter.oldSpace = LayoutManager.Current.CurrentLayout
                    End If
                    Dim viewExtent As New ExtensionPeticion(ConfigLoader.Config.getServiceBox, ConfigLoader.Config.ActSRID)
                    ' Fetches only when the view moved. For example, a pan changes the box string,
                    ' so GetBG runs and the new size and box are stored; a plain cursor move
                    ' leaves both equal and does nothing.
                    If activeMapGetter.oldSize <> viewExtent.ViewSize Or activeMapGetter.oldBox <> viewExtent.Box.toString("; ") Then
                        activeMapGetter.GetBG(True)
                        activeMapGetter.oldSize = viewExtent.ViewSize
                        activeMapGetter.oldBox = viewExtent.Box.toString("; ")
                    End If
                Catch ex As System.Exception
                    Debug.Print(ex.Message)
                End Try
            End If
        End If
    End Sub
    Public Sub viewChanged(o As Object, e As EventArgs)
        If Not ConfigLoader.Config.AutoRequest Then Exit Sub
        Dim activeMapGetter As MapGettingFunctions = DocHandlers.getActiveDocMapGetter(Nothing, SynchronizationContext.Current)
        Dim docMapGetter As MapGettingFunctions = DocHandlers.getDocMapGetter(Nothing, CType(o, Document), SynchronizationContext.Current)
        If Not IsNothing(activeMapGetter) AndAlso Not IsNothing(docMapGetter) Then
            If activeMapGetter.Equals(docMapGetter) Then
                Try
                    ' Each view change restarts the 500 ms timer, so a burst of changes causes a
                    ' single fetch. tmrDoc keeps the document from the event that created the timer.
                    If IsNothing(tmr) Then
                        tmrDoc = o
                        tmr = New System.Windows.Forms.Timer
                        tmr.Interval = 500
                        AddHandler tmr.Tick, AddressOf tmrTick
                    Else : tmr.Stop() : End If
                    ' Enabling after Stop restarts the full 500 ms interval.
                    tmr.Enabled = True
                Catch ex As System.Exception
                    Debug.Print(ex.Message)
                End Try
            End If
        End If
    End Sub
    Private Sub tmrTick()
        ' While any button is held, such as during a drag pan, the tick does nothing and the timer
        ' keeps firing every 500 ms.
        If GetAsyncKeyState(Keys.MButton) = 0 AndAlso GetAsyncKeyState(Keys.LButton) = 0 AndAlso GetAsyncKeyState(Keys.RButton) = 0 AndAlso GetAsyncKeyState(Keys.XButton1) = 0 AndAlso GetAsyncKeyState(Keys.XButton1) = 0 Then
            tmr.Stop()
            Try
                Dim activeMapGetter As MapGettingFunctions = DocHandlers.getActiveDocMapGetter(Nothing, SynchronizationContext.Current)
                Dim docMapGetter As MapGettingFunctions = DocHandlers.getDocMapGetter(Nothing, CType(tmrDoc, Document), SynchronizationContext.Current)
                If Not IsNothing(activeMapGetter) AndAlso Not IsNothing(docMapGetter) Then
                    If activeMapGetter.Equals(docMapGetter) Then
                        ' The captured document is fetched only if it is still the active one when
                        ' the tick runs.
                        docMapGetter.GetBG(True)
                    End If
                End If
            Catch ex As System.Exception
                Debug.Print(ex.Message)
            End Try
            ' Clearing both fields lets the next view change create a fresh timer and capture its
            ' own document.
            tmr.Dispose()
            tmr = Nothing
            tmrDoc = Nothing
        End If
    End Sub
    Public Sub CancelCommands()
        ' Brings the AutoCAD main window to the front by its title so the Escape sent next reaches
        ' the active drawing's command line and cancels the running command.
        AppActivate(Core.Application.MainWindow.Text)
        If Not IsNothing(Core.Application.DocumentManager.MdiActiveDocument) Then
            Core.Application.DocumentManager.MdiActiveDocument.SendStringToExecute(ChrW(Keys.Escape), False, True, False)
        End If
    End Sub
End Module
