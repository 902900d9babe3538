Imports System.Drawing
Imports System.Windows.Forms
Imports OxyPlot

''' <summary>
''' Shows a terrain profile as a line chart of height against distance, drawn with GDI+.
''' </summary>
Public Class frmPerfil
    Inherits Form

    ''' <summary>
    ''' Points of the profile, with X as distance and Y as height. The list starts empty, so OnPaint
    ''' draws nothing until SetPerfil replaces it.
    ''' </summary>
    Public Perfil As New List(Of DataPoint)
    Private TituloX As String = ""
    Private TituloY As String = ""

    Public Sub New()
        ClientSize = New Size(600, 320)
        DoubleBuffered = True
        ResizeRedraw = True
        BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Takes the points and the window and axis titles from the language keys, then calls
    ''' Invalidate so the chart is repainted with them.
    ''' </summary>
    Public Sub SetPerfil(Puntos As List(Of DataPoint), Lang As Internationalization.Language)
        Perfil = Puntos
        Text = Lang.getText4Key("main.toolsmenu.terrainprofile")
        TituloX = Lang.getText4Key("TerrainProfile.Distance")
        TituloY = Lang.getText4Key("TerrainProfile.Height")
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Perfil.Count = 0 Then Exit Sub
        ' The plot area leaves 70 pixels on the left for the height labels and 50 below for the
        ' distance labels. At the default 600 x 320 client size it is 500 x 240, with its bottom
        ' at 270.
        Dim area As New Rectangle(70, 30, ClientSize.Width - 100, ClientSize.Height - 80)
        Dim minX As Double = Perfil.Min(Function(p) p.X), maxX As Double = Perfil.Max(Function(p) p.X)
        Dim minY As Double = Perfil.Min(Function(p) p.Y), maxY As Double = Perfil.Max(Function(p) p.Y)
        ' A flat or single-point profile still gets a non-zero scale.
        If maxX = minX Then maxX = minX + 1
        If maxY = minY Then maxY = minY + 1
        ' Both axes are scaled linearly into the area, and Y is flipped because screen Y grows
        ' downwards. For example, with X from 0 to 1000, X 500 maps to 70 + 0.5 * 500 = 320, and
        ' with Y from 100 to 200, Y 150 maps to 270 - 0.5 * 240 = 150.
        Dim puntos As PointF() = Perfil.Select(Function(p) New PointF(CSng(area.Left + (p.X - minX) / (maxX - minX) * area.Width),
                                                                  CSng(area.Bottom - (p.Y - minY) / (maxY - minY) * area.Height))).ToArray()
        Dim g As Graphics = e.Graphics
        g.DrawRectangle(Pens.Gray, area)
        ' DrawLines needs at least two points, so a single-point profile shows only the frame and
        ' the labels.
        If puntos.Length > 1 Then g.DrawLines(Pens.SaddleBrown, puntos)
        g.DrawString(minX.ToString("0"), Font, Brushes.Black, area.Left, area.Bottom + 2)
        g.DrawString(maxX.ToString("0"), Font, Brushes.Black, area.Right - 30, area.Bottom + 2)
        g.DrawString(TituloX, Font, Brushes.Black, area.Left + area.Width \ 2 - 30, area.Bottom + 20)
        g.DrawString(maxY.ToString("0.0"), Font, Brushes.Black, 5, area.Top)
        g.DrawString(minY.ToString("0.0"), Font, Brushes.Black, 5, area.Bottom - 14)
        g.DrawString(TituloY, Font, Brushes.Black, 5, 8)
    End Sub
End Class
