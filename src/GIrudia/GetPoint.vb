Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput

Public Class GetPoint
    ''' <summary>
    ''' A point picked in the drawing, in the active SRS. A cancelled pick gives 0,0.
    ''' </summary>
    Public Shared Function getPoint(ByVal prompt As String) As CSTransform.CSPoint
        Dim res As PromptPointResult = Core.Application.DocumentManager.MdiActiveDocument.Editor.GetPoint(New PromptPointOptions(vbLf & prompt))
        If res.Status = PromptStatus.OK Then Return New CSTransform.CSPoint(res.Value.X, res.Value.Y, "EPSG:" & ConfigLoader.Config.ActSRID)
        Return New CSTransform.CSPoint(0, 0, "EPSG:" & ConfigLoader.Config.ActSRID)
    End Function
End Class
