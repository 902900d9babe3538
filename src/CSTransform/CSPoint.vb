''' <summary>
''' Immutable point that holds X and Y with a spatial reference string such as "EPSG:25830". SRID
''' takes the text after the last colon and converts it to an integer (25830 here), and falls back
''' to 4326 when that conversion fails. toString joins both values with "; " and turns decimal
''' commas into dots. Transformation and the list of available SRIDs are delegated to the
''' transformations module.
''' </summary>
Public Class CSPoint
    Private ReadOnly pX As Double
    Private ReadOnly pY As Double
    Private ReadOnly pSRS As String

    Public Sub New(X As Double, Y As Double, SRS As String)
        pX = X
        pY = Y
        pSRS = SRS
    End Sub

    Public ReadOnly Property X As Double
        Get
            Return pX
        End Get
    End Property

    Public ReadOnly Property Y As Double
        Get
            Return pY
        End Get
    End Property

    Public ReadOnly Property SRS As String
        Get
            Return pSRS
        End Get
    End Property

    Public ReadOnly Property SRID As String
        Get
            Try
                Return CInt(pSRS.Split(":")(pSRS.Split(":").GetUpperBound(0)))
            Catch ex As Exception
                SRID = 4326
            End Try
        End Get
    End Property

    Public Function toString()
        Return X.ToString.Replace(",", ".") & "; " & Y.ToString.Replace(",", ".")
    End Function

    Public Function TransformToCS(NewSRS As String) As CSPoint
        Return transformPoint(Me, NewSRS)
    End Function

    Public Shared Function getAvailableSRIDs() As Collection
        Return p_getAvailableSRIDs()
    End Function

End Class
