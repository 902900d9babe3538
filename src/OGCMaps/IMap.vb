Imports Internationalization

''' <summary>
''' Whether a map is fetched as one whole image or built from tiles.
''' </summary>
Public Enum MapMode
    FullMap = 0
    TiledMap = 1
End Enum

''' <summary>
''' Kind of service protocol a map is requested with.
''' </summary>
Public Enum MapType
    WMS = 0
    TMS = 1
    OSM = 2
    WMTS = 3
End Enum

''' <summary>
''' Item and Delete take a position in the collection, while ItemById and DeleteById take the map's
''' id.
''' </summary>
Public Interface IMaps
    Sub SetLang(Lang As Internationalization.Language)
    Sub Load()
    Sub Save()
    ReadOnly Property GetConfigFile As String
    Sub Add(Map As IMap)
    Function Item(Index As Integer) As IMap
    Function ItemById(ID As Integer) As IMap
    Function GetAsDataSet() As DataSet
    Sub Delete(Index As Integer)
    Sub DeleteById(ID As Integer)
    ReadOnly Property Count As Integer
End Interface

Public Interface IMap
    Property id As Integer
    Property Name As String
    Property Locked As Boolean
    Property SRS As String
End Interface
