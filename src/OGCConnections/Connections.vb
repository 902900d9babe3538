' Keeps in-memory lists of WMS and WMTS service connections, found by position or by
' case-insensitive URL and created on demand, and turns a service's advertised extent into a
' four-number BoundingBox in a requested coordinate system. Each list stores its connections in an
' array that grows by one on every Add, and reports success as the string "OK" or failure as the
' exception message. The URL lookups check that string before searching again. Lookups by position
' are zero-based, while the index-by-URL functions return one-based positions, with 0 meaning
' none.
Option Explicit On

Imports OgcConnector

''' <summary>
''' Rectangle of minimum and maximum coordinates, set once by the constructor and only read
''' afterwards; WMSConnections.getServiceBox builds it from two corner points.
''' </summary>
Public Class BoundingBox

    Dim pXMin As Double = 0
    Dim pYMin As Double = 0
    Dim pXMax As Double = 0
    Dim pYMax As Double = 0

    Public Sub New(XMin As Double, YMin As Double, XMax As Double, YMax As Double)
        pXMin = XMin
        pYMin = YMin
        pXMax = XMax
        pYMax = YMax

    End Sub

    ''' <summary>
    ''' Joins the values in XMin, YMin, XMax, YMax order; with bounds 1, 2, 3, 4 and the default
    ''' separator the result is "1; 2; 3; 4".
    ''' </summary>
    Public ReadOnly Property toString(Optional Separator As String = "; ") As String
        Get
            Return XMin & Separator & YMin & Separator & XMax & Separator & YMax
        End Get
    End Property

    Public ReadOnly Property XMin As Double
        Get
            Return pXMin
        End Get
    End Property

    Public ReadOnly Property YMin As Double
        Get
            Return pYMin
        End Get
    End Property

    Public ReadOnly Property XMax As Double
        Get
            Return pXMax
        End Get
    End Property

    Public ReadOnly Property YMax As Double
        Get
            Return pYMax
        End Get
    End Property

End Class

Public Class WMSConnections

    ''' <summary>
    ''' Nothing until the first Add, which is why Add and Count test for Nothing; valid indexes run
    ''' from 0 to Count - 1.
    ''' </summary>
    Dim pConnections() As OgcConnection

    ''' <summary>
    ''' Each call copies the array into one a slot larger and puts the connection last, so the order
    ''' of addition is kept; duplicates are not checked, and the result is always "OK".
    ''' </summary>
    Public Function Add(Conn As OgcConnection) As String

        If IsNothing(pConnections) Then
            ReDim Preserve pConnections(0)
            pConnections(0) = Conn
        Else
            ReDim Preserve pConnections(pConnections.GetUpperBound(0) + 1)
            pConnections(pConnections.GetUpperBound(0)) = Conn
        End If

        Return "OK"

    End Function

    ''' <summary>
    ''' If building the connection throws, its message is returned in place of "OK" and nothing is
    ''' stored.
    ''' </summary>
    Public Function Add(URL As String, ProxySettings As ProxySettings) As String

        Try

            Dim Conn As New OgcConnection(URL, ProxySettings)

            Return Add(Conn)

        Catch ex As Exception

            Return ex.Message

        End Try

    End Function

    Public Function Count() As Integer

        If IsNothing(pConnections) Then
            Return 0
        Else
            Return pConnections.Length
        End If

    End Function

    ''' <summary>
    ''' Zero-based; an index outside 0 to Count - 1, or any index while the list is still empty,
    ''' raises an exception rather than returning Nothing.
    ''' </summary>
    Public Function getConnectionByIndex(Index As Integer) As OgcConnection

        Return pConnections(Index)

    End Function

    ''' <summary>
    ''' Both URLs are lowercased before comparing, and the first match wins. When creating, the
    ''' recursive call passes False, so at most one add and one extra search happen; a failed add
    ''' gives Nothing.
    ''' </summary>
    Public Function getConnectionByURL(URL As String, CreateIfNotFound As Boolean, ProxySettings As ProxySettings) As OgcConnection

        For i As Integer = 0 To Count() - 1
            If pConnections(i).Url.ToLower = URL.ToLower Then Return pConnections(i)
        Next

        If CreateIfNotFound Then

            If Add(URL, ProxySettings) = "OK" Then

                Return getConnectionByURL(URL, False, ProxySettings)

            Else

                Return Nothing

            End If

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' Returns the one-based position, so the first entry gives 1, and 0 means not found or a
    ''' failed add; subtract 1 before handing the result to getConnectionByIndex.
    ''' </summary>
    Public Function getConnectionIndexByURL(URL As String, CreateIfNotFound As Boolean, ProxySettings As ProxySettings) As Integer

        For i As Integer = 0 To Count() - 1
            If pConnections(i).Url.ToLower = URL.ToLower Then Return i + 1
        Next

        If CreateIfNotFound Then

            If Add(URL, ProxySettings) = "OK" Then

                Return getConnectionIndexByURL(URL, False, ProxySettings)

            Else

                Return 0

            End If

        Else

            Return 0

        End If

    End Function

    Public Function getBoundingBoxByIndex(Index As Integer, SRS As String) As BoundingBox

        Return getServiceBox(getConnectionByIndex(Index), SRS)

    End Function

    Public Function getBoundingBoxByURL(URL As String, SRS As String, ProxySettings As ProxySettings) As BoundingBox

        ' Passes False, so a URL not already in the list is never added here and must have been
        ' added beforehand.
        Return getServiceBox(getConnectionByURL(URL, False, ProxySettings), SRS)

    End Function

    Private Function getServiceBox(OGCCon As OgcConnection, SRS As String) As BoundingBox

        ' Keeps only the text after the last colon, so "EPSG:25830" gives "25830" and a bare
        ' "25830" stays as it is.
        Dim SRID As String = SRS.Split(":")(SRS.Split(":").GetUpperBound(0))

        Dim Box As OgcConnector.BoundingBox

        ' The top-level layer's boxes are tried with the requested code first, then with a fixed
        ' list of codes in order; the first hit ends the search.
        Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID(SRID)

        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID("4326")
        End If

        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID("84")
        End If

        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID("23030")
        End If

        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID("25830")
        End If

        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.BoundingBoxes.GetBySRID("4258")
        End If

        If IsNothing(Box) Then

            ' The first child layer is searched, in the same order, only when the top layer
            ' matched nothing and the child lists at least one box.
            If OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.Count > 0 Then

                Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID(SRID)

                If IsNothing(Box) Then
                    Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID("4326")
                End If

                If IsNothing(Box) Then
                    Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID("84")
                End If

                If IsNothing(Box) Then
                    Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID("23030")
                End If

                If IsNothing(Box) Then
                    Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID("25830")
                End If

                If IsNothing(Box) Then
                    Box = OGCCon.Capabilities.Capability.Layer.Layers(0).BoundingBoxes.GetBySRID("4258")
                End If

            End If

        End If

        ' Failing all of those codes, the top layer's geographic box is taken and reprojected below.
        If IsNothing(Box) Then
            Box = OGCCon.Capabilities.Capability.Layer.LatLonBoundingBox
        End If

        Dim boxSRS As Integer

        ' "EPSG:4326" yields 4326 from the second segment; text without a colon, or with one at
        ' position 0, is converted to Integer whole.
        If Box.SRS.IndexOf(":") > 0 Then
            boxSRS = Box.SRS.Split(":")(1)
        Else
            boxSRS = Box.SRS
        End If

        ' p1 is the minimum corner and p2 the maximum; each is transformed on its own, so the
        ' result is the box spanned by the two projected corners.
        Dim p1 As New CSTransform.CSPoint(Box.MinX, Box.MinY, boxSRS)
        Dim p2 As New CSTransform.CSPoint(Box.MaxX, Box.MaxY, boxSRS)

        ' When the box already uses the requested code, the coordinates pass through unchanged;
        ' otherwise both corners are converted using the full SRS string as given, not just SRID.
        If boxSRS <> SRID Then
            p1 = p1.TransformToCS(SRS)
            p2 = p2.TransformToCS(SRS)
        End If

        Return New BoundingBox(p1.X, p1.Y, p2.X, p2.Y)

    End Function

End Class

Public Class WMTSConnections

    ''' <summary>
    ''' Follows the same growth rules as the WMS list and is indexed from zero in the same way,
    ''' holding WMTS service descriptions instead of connections.
    ''' </summary>
    Dim pConnections() As WMTSServiceInfo

    Public Function Add(Conn As WMTSServiceInfo) As String

        If IsNothing(pConnections) Then
            ReDim Preserve pConnections(0)
            pConnections(0) = Conn
        Else
            ReDim Preserve pConnections(pConnections.GetUpperBound(0) + 1)
            pConnections(pConnections.GetUpperBound(0)) = Conn
        End If

        Return "OK"

    End Function

    ''' <summary>
    ''' If constructing the service description throws, its message is returned and the list is left
    ''' unchanged.
    ''' </summary>
    Public Function Add(URL As String, ProxySettings As ProxySettings) As String

        Try

            Dim Conn As New WMTSServiceInfo(URL, ProxySettings)

            Return Add(Conn)

        Catch ex As Exception

            Return ex.Message

        End Try

    End Function

    Public Function Count() As Integer

        If IsNothing(pConnections) Then
            Return 0
        Else
            Return pConnections.Length
        End If

    End Function

    Public Function getConnectionByIndex(Index As Integer) As WMTSServiceInfo

        Return pConnections(Index)

    End Function

    ''' <summary>
    ''' Matching is case-insensitive, and when creating, at most one add and one extra search are
    ''' made, as in the WMS list.
    ''' </summary>
    Public Function getConnectionByURL(URL As String, CreateIfNotFound As Boolean, ProxySettings As ProxySettings) As WMTSServiceInfo

        For i As Integer = 0 To Count() - 1
            If pConnections(i).URL.ToLower = URL.ToLower Then Return pConnections(i)
        Next

        If CreateIfNotFound Then

            If Add(URL, ProxySettings) = "OK" Then

                Return getConnectionByURL(URL, False, ProxySettings)

            Else

                Return Nothing

            End If

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' One-based like its WMS counterpart, with 0 for not found or a failed add.
    ''' </summary>
    Public Function getConnectionIndexByURL(URL As String, CreateIfNotFound As Boolean, ProxySettings As ProxySettings) As Integer

        For i As Integer = 0 To Count() - 1
            If pConnections(i).URL.ToLower = URL.ToLower Then Return i + 1
        Next

        If CreateIfNotFound Then

            If Add(URL, ProxySettings) = "OK" Then

                Return getConnectionIndexByURL(URL, False, ProxySettings)

            Else

                Return 0

            End If

        Else

            Return 0

        End If

    End Function

    Public Function getBoundingBoxByIndex(Index As Integer, LayerName As String, SRS As String) As BoundingBox

        Return getServiceBox(getConnectionByIndex(Index), LayerName, SRS)

    End Function

    ''' <summary>
    ''' A URL that has not been added beforehand is not fetched here, because the lookup passes
    ''' False.
    ''' </summary>
    Public Function getBoundingBoxByURL(URL As String, LayerName As String, SRS As String, ProxySettings As ProxySettings) As BoundingBox

        Return getServiceBox(getConnectionByURL(URL, False, ProxySettings), LayerName, SRS)

    End Function

    Private Function getServiceBox(OGCCon As WMTSServiceInfo, LayerName As String, SRS As String) As BoundingBox

        ' The layer is looked up by its name, and GetBBox receives the requested coordinate
        ' system (the tile matrix set) unchanged.
        Return OGCCon.GetBBox(LayerName, SRS)

    End Function

End Class
