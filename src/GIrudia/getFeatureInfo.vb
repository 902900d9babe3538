Imports System.Globalization
Imports OgcConnector

Public Class getFeatureInfo
    Private pCOnn As OgcConnection
    Private operation As String = "GetFeatureInfo"
    Public BBox As New BoundingBox
    ''' <summary>
    ''' Información de las capas sobre las que realizar la consulta. Corresponde al parámetro query_layers
    ''' </summary>
    ''' <remarks></remarks>
    Public Query_Layers As New List(Of String)
    Public Width As Integer
    Public Height As Integer

    ''' <summary>
    ''' Coordenada X para calcular información (en pixels)
    ''' </summary>
    ''' <remarks></remarks>
    Public X_Pix As Integer
    ''' <summary>
    ''' Coordenada Y para calcular información (en pixels)
    ''' </summary>
    ''' <remarks></remarks>
    Public Y_Pix As Integer
    Public Info_Format As String
    Public Feature_Count As Integer
    Public Exceptions_Format As String
    Public Sub New(ByVal Connection As OgcConnector.OgcConnection)
        Me.pCOnn = Connection
    End Sub
    ''' <summary>
    ''' Builds the request address from the connection's URL and the public fields. None of the
    ''' values are escaped here.
    ''' </summary>
    Public Function ToUrlEncodedString() As String
        Dim myURL As String = pCOnn.Url
        ' An address that already has a query string gets the request appended with & instead
        ' of a second ?.
        If (myURL.IndexOf("?") > 0) Then
            myURL &= "&request=" & operation
        Else
            myURL &= "?request=" & operation
        End If
        myURL &= "&version=" & pCOnn.Capabilities.Version

        Dim MajorVersion As Integer = 0
        Dim MinorVersion As Integer = 0
        Dim BuildVersion As Integer = 0

        ' The version must have three dot-separated numeric parts, such as 1.3.0. Fewer parts
        ' or a non-numeric part throw here.
        Dim myVersionTokens() As String = pCOnn.Capabilities.Version.Split({"."}, StringSplitOptions.None)
        MajorVersion = CInt(myVersionTokens(0))
        MinorVersion = CInt(myVersionTokens(1))
        BuildVersion = CInt(myVersionTokens(2))

        ' Versions below 1.3, such as 1.1.1, send srs and x/y. Version 1.3 and any major version
        ' above 1 send crs and i/j.
        Dim PixelParams() As String = {"&x=", "&y="}
        If (MajorVersion <= 1) And (MinorVersion < 3) Then
            myURL &= "&srs=" & BBox.SRS
            myURL &= "&bbox=" & BBox.ToString
        Else
            myURL &= "&crs=" & BBox.SRS
            PixelParams = {"&i=", "&j="}
            ' For these geographic systems under crs, the box is written latitude first. For
            ' example, MinX -3, MinY 43, MaxX -2, MaxY 44 gives 43,-3,44,-2.
            If String.Equals(BBox.SRS, "EPSG:4326", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(BBox.SRS, "EPSG:4269", StringComparison.InvariantCultureIgnoreCase) Or String.Equals(BBox.SRS, "EPSG:4267", StringComparison.InvariantCultureIgnoreCase) Then
                myURL &= "&bbox=" & BBox.MinY.ToString(CultureInfo.InvariantCulture) & "," & BBox.MinX.ToString(CultureInfo.InvariantCulture) & "," & BBox.MaxY.ToString(CultureInfo.InvariantCulture) & "," & BBox.MaxX.ToString(CultureInfo.InvariantCulture)
            Else
                myURL &= "&bbox=" & BBox.ToString
            End If
        End If

        myURL &= "&width=" & Width
        myURL &= "&height=" & Height
        ' The same layer list is sent as both layers and query_layers.
        myURL &= "&layers=" & String.Join(",", Query_Layers.ToArray)
        myURL &= "&query_layers=" & String.Join(",", Query_Layers.ToArray)
        ' STYLES is a required parameter; empty asks for each layer's default style.
        myURL &= "&styles="

        myURL &= PixelParams(0) & Me.X_Pix
        myURL &= PixelParams(1) & Me.Y_Pix
        myURL &= "&info_format=" & Me.Info_Format
        myURL &= "&feature_count=" & Me.Feature_Count
        myURL &= "&exceptions=" & Me.Exceptions_Format

        myURL &= "&servicename=" & pCOnn.Capabilities.Service.Name.Trim


        Return myURL
    End Function


End Class
