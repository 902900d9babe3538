' Gives a TMS service the same map-list interface as other services, holding a single map built
' from the service itself. Load adds that one TMS map. Nothing is read from or written to disk, so
' GetConfigFile is empty, and Save, Add, Delete and DeleteById all throw NotSupportedException.
Imports System.Xml.XPath

Public Class TMSMaps
    Implements OGCMaps.IMaps

    Dim pAppName As String
    Dim pLang As Internationalization.Language
    Dim pMaps As New Collection
    Dim loading As Boolean = False
    Dim pService As Service

    Public Sub New(Service As Service, Lang As Internationalization.Language, AppName As String)
        pAppName = AppName
        SetLang(Lang)
        pService = Service
    End Sub

    Public Sub SetLang(Lang As Internationalization.Language) Implements OGCMaps.IMaps.SetLang
        pLang = Lang
    End Sub


    ''' <summary>
    ''' Each call appends another TMS map, so calling Load twice leaves two entries.
    ''' </summary>
    Public Sub Load() Implements OGCMaps.IMaps.Load
        loading = True
        pMaps.Add(New TMS(pService))
        loading = False
    End Sub

    Public Sub Save() Implements OGCMaps.IMaps.Save
        Throw New NotSupportedException
    End Sub

    Public ReadOnly Property GetConfigFile As String Implements OGCMaps.IMaps.GetConfigFile
        Get
            Return String.Empty
        End Get
    End Property

    Public Sub Add(Map As OGCMaps.IMap) Implements OGCMaps.IMaps.Add
        Throw New NotSupportedException
    End Sub

    ''' <summary>
    ''' Index is 1-based, as in the underlying Collection.
    ''' </summary>
    Public Function Item(Index As Integer) As OGCMaps.IMap Implements OGCMaps.IMaps.Item
        Return pMaps.Item(Index)
    End Function

    Public Function ItemById(ID As Integer) As OGCMaps.IMap Implements OGCMaps.IMaps.ItemById
        For lngLoop = 1 To Count
            Dim Map As OGCMaps.IMap = Item(lngLoop)
            If Map.id = ID Then Return Item(lngLoop)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same six columns as WMSMaps so that Services.getAllMapsAsDataSet can merge the
    ''' tables. Transparent, ImageFormat and Layers, which a TMS map lacks, are left blank.
    ''' </summary>
    Public Function GetAsDataSet() As System.Data.DataSet Implements OGCMaps.IMaps.GetAsDataSet
        Dim DS As New DataSet()
        Dim DT As DataTable = DS.Tables.Add("Services")

        Dim Row(5) As String
        DT.Columns.Add("id")
        DT.Columns.Add("Name")
        DT.Columns.Add("Transparent")
        DT.Columns.Add("ImageFormat")
        DT.Columns.Add("SRS")
        DT.Columns.Add("Layers")
        For lngLoop = 1 To Count
            Dim Map As TMS = Item(lngLoop)
            Row(0) = Map.id
            Row(1) = Map.Name
            Row(2) = "" ' Transparent
            Row(3) = "" ' ImageFormat
            Row(4) = Map.SRS
            Row(5) = "" ' Layers
            DT.Rows.Add(Row)
        Next
        Return DS
    End Function

    Public Sub Delete(Index As Integer) Implements OGCMaps.IMaps.Delete
        Throw New NotSupportedException
    End Sub

    Public Sub DeleteById(ID As Integer) Implements OGCMaps.IMaps.DeleteById
        Throw New NotSupportedException
    End Sub

    Public ReadOnly Property Count As Integer Implements OGCMaps.IMaps.Count
        Get
            Return pMaps.Count
        End Get
    End Property
End Class
