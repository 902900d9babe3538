' Works out the part of the current AutoCAD view that should be requested, and at what scale.
' Zooming sets the drawing view from a window or a centre point. ExtensionPeticion reads the
' visible extent and screen pixel size, clips the extent to a maximum bounding box, and scales the
' pixel size to match. It then derives a scale and snaps it to a value from Config.Scales. All of
' this works on the active document and needs a layout to be current.
Imports OGCConnections
Imports System.Math
Imports ConfigLoader
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices.Core

Public Class Zooming
    ''' <summary>
    ''' The view is centred on the window's midpoint and sized to its full width and height; for
    ''' (0,0)-(200,100) the centre is (100,50), Height 100 and Width 200.
    ''' </summary>
    Public Shared Sub ZoomWindow(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Dim Punto1 As Point2d = New Point2d(XMin, YMin)
        Dim Punto2 As Point2d = New Point2d(XMax, YMax)

        Dim vista = New ViewTableRecord
        vista.CenterPoint = Punto1 + ((Punto2 - Punto1) / 2.0)
        vista.Height = Punto2.Y - Punto1.Y
        vista.Width = Punto2.X - Punto1.X

        ' When a paper-space layout is current and CVPORT is 1, the editor switches into model
        ' space first so that SetCurrentView acts on a viewport.
        If (String.Equals(LayoutManager.Current.CurrentLayout, "model", StringComparison.InvariantCultureIgnoreCase) = False) Then
            If (Application.GetSystemVariable("CVPORT") = 1) Then Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace()
        End If
        Application.DocumentManager.MdiActiveDocument.Editor.SetCurrentView(vista)
    End Sub
    ''' <summary>
    ''' Keeps the current VIEWSIZE height and widens it by the screen aspect ratio, so the view is
    ''' moved to (X,Y) without changing the zoom.
    ''' </summary>
    Public Shared Sub Center(ByVal X As Double, ByVal Y As Double)
        Dim V_windowsize As Double
        Dim H_windowsize As Double
        Dim ScreenSize As Point2d = Application.GetSystemVariable("SCREENSIZE")


        V_windowsize = Application.GetSystemVariable("VIEWSIZE")
        H_windowsize = V_windowsize * ScreenSize.X / ScreenSize.Y

        ZoomWindow(X - H_windowsize / 2, Y - V_windowsize / 2, X + H_windowsize / 2, Y + V_windowsize / 2)
    End Sub
End Class
''' <summary>
''' Computes its results once in the constructor; the read-only properties only return them.
''' </summary>
Public Class ExtensionPeticion
    Private p_Box As OGCConnections.BoundingBox
    Private out_Box As OGCConnections.BoundingBox
    Private out_Escala As Double
    Private out_largura As Double
    Private out_altura As Double
    Private out_viewsize As Double
    Public ReadOnly Property Box As OGCConnections.BoundingBox
        Get
            Return out_Box
        End Get
    End Property
    Public ReadOnly Property Escala As Double
        Get
            Return out_Escala
        End Get
    End Property
    ''' <summary>
    ''' The stored Double is converted to Integer on return, as is Altura's.
    ''' </summary>
    Public ReadOnly Property Largura As Integer
        Get
            Return out_largura
        End Get
    End Property
    Public ReadOnly Property Altura As Integer
        Get
            Return out_altura
        End Get
    End Property
    Public ReadOnly Property ViewSize As Double
        Get
            Return out_viewsize
        End Get
    End Property


    ''' <summary>
    ''' Returns the visible window in drawing units, the screen size in pixels, and the window's
    ''' width in drawing units through viewsize.
    ''' </summary>
    Private Sub GetActualViewExtent(ByRef XMin As Double, ByRef YMin As Double, ByRef XMax As Double, ByRef YMax As Double, ByRef largura As Integer, ByRef altura As Integer, ByRef viewsize As Double)
        Dim Center As Point3d
        Dim V_windowsize As Double
        Dim Screensize As Point2d

        ' In a layout, centre and height come from the current Viewport object; in the Model
        ' layout they come from VIEWCTR and VIEWSIZE.
        If (String.Equals(LayoutManager.Current.CurrentLayout, "model", StringComparison.InvariantCultureIgnoreCase) = False) Then
            Dim DataBBDD As Database = Application.DocumentManager.MdiActiveDocument.Database
            Using tran As Transaction = DataBBDD.TransactionManager.StartTransaction
                If (Application.GetSystemVariable("CVPORT") = 1) Then Application.DocumentManager.MdiActiveDocument.Editor.SwitchToModelSpace()
                Dim CurrentView As Viewport = TryCast(tran.GetObject(Application.DocumentManager.MdiActiveDocument.Editor.CurrentViewportObjectId, OpenMode.ForRead), Viewport)

                Center = New Point3d(CurrentView.ViewCenter.X, CurrentView.ViewCenter.Y, 0)

                Screensize = Application.GetSystemVariable("SCREENSIZE")
                V_windowsize = CurrentView.ViewHeight

            End Using

        Else

            V_windowsize = Application.GetSystemVariable("VIEWSIZE")
            Center = Application.GetSystemVariable("VIEWCTR")
            Screensize = Application.GetSystemVariable("SCREENSIZE")

        End If

        'Calcular proporsión y ajustar bbox ventana AutoCAD al formato determinado por screensize (Pantalla CAD)

        YMin = Center.Y - V_windowsize / 2
        YMax = Center.Y + V_windowsize / 2
        ' Width follows the screen aspect ratio: VIEWSIZE 100 on an 800x600 screen gives 133.33
        ' units.
        Dim H_windowsize As Double = V_windowsize * Screensize.X / Screensize.Y

        XMin = Center.X - H_windowsize / 2
        XMax = Center.X + H_windowsize / 2

        largura = Screensize.X
        altura = Screensize.Y
        viewsize = H_windowsize
    End Sub

    ''' <summary>
    ''' On any exception the message is shown and fields not yet set keep their defaults.
    ''' </summary>
    Public Sub New(ByVal MaxBBox As OGCConnections.BoundingBox, ByVal SRID As Integer)
        Dim NuevoXMin As Double
        Dim NuevoYMin As Double
        Dim NuevoXMax As Double
        Dim NuevoYMax As Double
        p_Box = MaxBBox

        Try
            ' The Double fields are passed to Integer ByRef parameters, so the pixel sizes come
            ' back as whole numbers.
            GetActualViewExtent(NuevoXMin, NuevoYMin, NuevoXMax, NuevoYMax, out_largura, out_altura, out_viewsize)

            Dim perdida_extent As Boolean = False
            Dim extent_cambiado As Boolean = False
            ' For each side, if MaxBBox lies inside the view on that side, the view edge is pulled
            ' in to it; if MaxBBox lies wholly beyond the view's opposite edge, the extent is
            ' marked lost.
            If p_Box.XMin > NuevoXMin Then
                If p_Box.XMin < NuevoXMax Then
                    NuevoXMin = p_Box.XMin
                    extent_cambiado = True
                Else
                    perdida_extent = True
                End If
            End If
            If p_Box.YMin > NuevoYMin Then
                If p_Box.YMin < NuevoYMax Then
                    NuevoYMin = p_Box.YMin
                    extent_cambiado = True
                Else
                    perdida_extent = True
                End If
            End If
            ' The X and Y maximum tests compare against minimums that may already have been moved
            ' above.
            If p_Box.XMax < NuevoXMax Then
                If p_Box.XMax > NuevoXMin Then
                    NuevoXMax = p_Box.XMax
                    extent_cambiado = True
                Else
                    perdida_extent = True
                End If
            End If
            If p_Box.YMax < NuevoYMax Then
                If p_Box.YMax > NuevoYMin Then
                    NuevoYMax = p_Box.YMax
                    extent_cambiado = True
                Else
                    perdida_extent = True
                End If
            End If
            ' A lost extent exits early with a fixed small box and a scale of -1, so
            ' CalcularEscala is not applied.
            If perdida_extent = True Then
                out_Box = New OGCConnections.BoundingBox(1, 1, 1.1, 1.1)
                out_Escala = -1
                Exit Sub
            End If
            If extent_cambiado Then
                ' Pixel size is rescaled to the clipped box at the same units per pixel: 133.33
                ' units over 800 px, clipped to 66.67 units, gives 400 px.
                Dim unitsPerPixel As Double = out_viewsize / out_largura
                out_largura = (NuevoXMax - NuevoXMin) / unitsPerPixel
                out_altura = (NuevoYMax - NuevoYMin) / unitsPerPixel
            End If
            out_Box = New OGCConnections.BoundingBox(NuevoXMin, NuevoYMin, NuevoXMax, NuevoYMax)
            ' Any other SRID leaves -1, which is still passed through CalcularEscala.
            Select Case SRID
                Case 23030, 25830
                    If out_largura < out_altura Then
                        ' Half the box extent along the smaller pixel side is multiplied by
                        ' 7086.61 and divided by that side's pixels. For example, a width of 1000
                        ' over 500 px gives 500*7086.61/500 = 7086.61.
                        out_Escala = ((out_Box.XMax + out_Box.XMin) / 2 - out_Box.XMin) * 7086.61 / out_largura
                    Else
                        out_Escala = ((out_Box.YMax + out_Box.YMin) / 2 - out_Box.YMin) * 7086.61 / out_altura
                    End If
                ' Corner coordinates are treated as EPSG:4326 and transformed to EPSG:23030 before
                ' the same formula is applied.
                Case 4326, 84
                    Dim minp As CSTransform.CSPoint = (New CSTransform.CSPoint(out_Box.XMin, out_Box.YMin, "EPSG:4326")).TransformToCS("EPSG:23030")
                    Dim maxp As CSTransform.CSPoint = (New CSTransform.CSPoint(out_Box.XMax, out_Box.YMax, "EPSG:4326")).TransformToCS("EPSG:23030")
                    If out_largura < out_altura Then
                        out_Escala = ((maxp.X + minp.X) / 2 - minp.X) * 7086.61 / out_largura
                    Else
                        out_Escala = ((maxp.Y + minp.Y) / 2 - minp.Y) * 7086.61 / out_altura
                    End If
                Case Else
                    out_Escala = -1
            End Select
            ' The Double scale is converted to Long by the Function's parameter.
            out_Escala = CalcularEscala(out_Escala)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Snaps Escala to an entry of Config.Scales, returning that entry.
    ''' </summary>
    Private Function CalcularEscala(ByVal Escala As Long) As Long
        Dim saveescala As Long
        Dim i As Integer
        ' Stops at the first entry not below Escala. If none is found, i ends one past the upper
        ' bound and saveescala holds the last entry.
        For i = 0 To Config.Scales.GetUpperBound(0)
            saveescala = Config.Scales(i)
            If Not (Config.Scales(i) < Escala) Then Exit For
        Next
        ' An exact match, the first entry or the last entry is kept as is. Otherwise the nearer of
        ' entries i and i-1 is chosen, and a tie goes to i-1. With entries 1000 and 2000 and
        ' Escala 1400, 600 is not less than 400, so the result is 1000.
        If saveescala = Escala Then
            'no hacemos nada
        ElseIf saveescala = Config.Scales(0) Then
            'no hacemos nada
        ElseIf saveescala = Config.Scales(Config.Scales.GetUpperBound(0)) Then
            'no hacemos nada
        ElseIf Config.Scales(i) - Escala < Escala - Config.Scales(i - 1) Then
            'no hacemos nada
        Else
            saveescala = Config.Scales(i - 1)
        End If
        CalcularEscala = saveescala
    End Function
End Class
