''' <summary>
''' A WMS map: the layers of one service drawn with one format and SRS.
''' </summary>
Public Class WMS
    Implements IMap

    Public Property id As Integer Implements IMap.id
    Public Property Name As String Implements IMap.Name
    Public Property Locked As Boolean Implements IMap.Locked
    Public Property SRS As String Implements IMap.SRS
    ''' <summary>
    ''' The number saved as &lt;WMS&gt; in the maps file.
    ''' </summary>
    Public Property WMSNumber As Integer
    Public Property Transparent As Boolean
    Public Property ImageFormat As String
    Public Property MapMode As MapMode
    Public Property Layers As Layers

    Public Sub New(Service As Service)
        Layers = New Layers(Service)
    End Sub
End Class
