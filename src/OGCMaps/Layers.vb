''' <summary>
''' One layer of a WMS map.
''' </summary>
Public Class Layer
    Public Property Name As String
    Public Property Title As String
    Public Property StyleName As String
    Public Property LegendURL As String
    Public Property Queryable As Boolean
End Class

''' <summary>
''' The layers of a WMS map, in drawing order, in a 1-based VB Collection.
''' </summary>
Public Class Layers
    Private pService As Service
    Private pLayers As New Collection

    Public Sub New(Service As Service)
        pService = Service
    End Sub

    ''' <summary>
    ''' Loaded is True for layers read from a maps file; either way the layer is only added, the
    ''' caller saves the maps.
    ''' </summary>
    Public Sub Add(Layer As Layer, Loaded As Boolean)
        pLayers.Add(Layer)
    End Sub

    Public Sub Add(Name As String, Title As String, StyleName As String, LegendURL As String, Queryable As Boolean)
        Add(New Layer With {.Name = Name, .Title = Title, .StyleName = StyleName, .LegendURL = LegendURL, .Queryable = Queryable}, False)
    End Sub

    ''' <summary>
    ''' Index is 1-based, as in a VB Collection.
    ''' </summary>
    Public Function Item(Index As Integer) As Layer
        Return pLayers.Item(Index)
    End Function

    Public ReadOnly Property Count As Integer
        Get
            Return pLayers.Count
        End Get
    End Property

    Public Function GetNamesAsList() As List(Of String)
        Dim Names As New List(Of String)
        For Each L As Layer In pLayers
            Names.Add(L.Name)
        Next
        Return Names
    End Function

    ''' <summary>
    ''' Names of the queryable layers only, the ones a GetFeatureInfo may ask.
    ''' </summary>
    Public Function GetNamesAsListForFeatureInfo() As List(Of String)
        Dim Names As New List(Of String)
        For Each L As Layer In pLayers
            If L.Queryable Then Names.Add(L.Name)
        Next
        Return Names
    End Function

    ''' <summary>
    ''' The title of the first layer with that name; the name itself when none has it.
    ''' </summary>
    Public Function GetTitle4LayerName(LayerName As String) As String
        For Each L As Layer In pLayers
            If L.Name = LayerName Then Return L.Title
        Next
        Return LayerName
    End Function
End Class
