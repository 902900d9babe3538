''' <summary>
''' One entry of the catalogue. Its maps are made for its type when it is created: WMS gives
''' WMSMaps, WMTS gives WMTSMaps, TMS and OSM give TMSMaps.
''' </summary>
Public Class Service
    Public ReadOnly Property id As Integer
    ''' <summary>
    ''' False for entries read from the catalogue's WebSource; Services.Save leaves those out.
    ''' </summary>
    Public ReadOnly Property Local As Boolean
    ''' <summary>
    ''' Address or path of a remote maps file read before the local one; empty for none.
    ''' </summary>
    Public ReadOnly Property WebSource As String
    Public Property UseProxy As Boolean
    Public Property Name As String
    Public Property [Abstract] As String
    Public Property URL As String
    Public Property Version As String
    Public Property OverrideURL As String
    Public Property Type As MapType
    Public ReadOnly Property Maps As IMaps

    Public Sub New(id As Integer, Local As Boolean, WebSource As String, Lang As Internationalization.Language, AppName As String, Type As MapType)
        Me.id = id
        Me.Local = Local
        Me.WebSource = WebSource
        Me.Type = Type
        Select Case Type
            Case MapType.WMTS
                Maps = New WMTSMaps(Me, Lang, AppName)
            Case MapType.TMS, MapType.OSM
                Maps = New TMSMaps(Me, Lang, AppName)
            Case Else
                Maps = New WMSMaps(Me, Lang, AppName)
        End Select
    End Sub
End Class
