''' <summary>
''' Describes one located item: its id, names keyed by language, EPSG code, bounding box, and nested
''' related items keyed by id.
''' </summary>
Public Class Relation
    Public ID As String
    Public Names As Dictionary(Of String, String)
    Public EPSG As Integer
    Public BoundingBox As BoundingBox
    Public Relateds As Dictionary(Of String, Relation)
    Sub New()
        Names = New Dictionary(Of String, String)
        BoundingBox = New BoundingBox
        Relateds = New Dictionary(Of String, Relation)
    End Sub

End Class
