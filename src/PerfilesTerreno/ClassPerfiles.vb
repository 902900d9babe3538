Imports Newtonsoft.Json
Imports OxyPlot

''' <summary>
''' Class to get data related to elevation profiles of terrain
''' Input data: 
'''     List of coordinates
'''     Coordinate Reference System (SRS) (Optional)
''' Output data:
''' Request options:
'''     coors=x1,y1,x2,y2,...&amp;srs=32717
''' </summary>

Public Class Perfiles
    Private ReadOnly pServiceURL As String

    Public Sub New(ServiceURL As String)
        pServiceURL = ""
        If Not String.IsNullOrEmpty(ServiceURL) AndAlso Uri.IsWellFormedUriString(ServiceURL, UriKind.Absolute) Then
            pServiceURL = ServiceURL

            ' A "?" is appended when the URL has none, and a "&" when its query does not already
            ' end in one, so the query parameters can be appended straight after it.
            If pServiceURL.IndexOf("?") <= 0 Then
                pServiceURL += "?"
            ElseIf Not pServiceURL.EndsWith("?") AndAlso Not pServiceURL.EndsWith("&") Then
                pServiceURL += "&"
            End If
        Else
            Throw New InvalidOperationException("Invalid or empty service URL")
        End If
    End Sub

    Private formulario As frmPerfil = Nothing

    Public Delegate Sub ProfileFinishedEventHandler(sender As frmPerfil)
    Public Event ProfileFinished As ProfileFinishedEventHandler
    Private pLang As Internationalization.Language


    ''' <summary>
    ''' Get data related to elevation profiles of terrain based on: List of coordinates and Coordinate Reference System (SRS)
    ''' </summary>
    ''' <param name="ListaPuntos">List of coordinates</param>
    ''' <param name="SRS">Coordinate Reference System (SRS) (Optional)</param>
    ''' <remarks>Use only coordinates in SRS 32717 or 32718</remarks>
    Public Sub GetPerfil(Lang As Internationalization.Language, ListaPuntos As List(Of CSTransform.CSPoint), Optional ByVal SRS As String = "")
        pLang = Lang

        ' At least two points are needed to form a profile. With fewer, the method throws before
        ' any request is sent.
        If (ListaPuntos.Count > 1) Then
            ' Without an explicit SRS, the first point's SRS is used for the whole list.
            If (String.IsNullOrEmpty(SRS)) Then
                SRS = ListaPuntos(0).SRS
            End If

            Dim coordenadas As String = ""
            For Each pnto In ListaPuntos
                ' Every point adds a leading comma, which the Trim below removes. Invariant
                ' culture keeps "." as the decimal mark, since "," separates the values. For
                ' example, (500000.5, 9800000) and (500100, 9800100) give
                ' "500000.5,9800000,500100,9800100".
                coordenadas += "," + pnto.X.ToString(System.Globalization.CultureInfo.InvariantCulture) + "," + pnto.Y.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Next
            coordenadas = coordenadas.Trim(",".ToCharArray())

            Dim URL As String = pServiceURL + "coors=" + coordenadas + "&srs=" + SRS

            Try
                ' This callback and the protocol setting apply to every later request in the
                ' process. A certificate is accepted only when there are no policy errors.
                System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateChain

                'Enable TLS 1.1 and TLS 1.2 communications
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 Or System.Net.SecurityProtocolType.Tls12


                Dim json_response As String
                Using client As New System.Net.WebClient()
                    json_response = client.DownloadString(URL)
                End Using
                Dim serviceResponse As Perfil_JSON = JsonConvert.DeserializeObject(Of Perfil_JSON)(json_response)
                ReadResponse(ListaPuntos, serviceResponse)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            Throw New ArgumentOutOfRangeException(Nothing, pLang.getText4Key("TerrainProfile.ERROR.NotEnoughPoints"))
        End If
    End Sub
    Private Function ValidateChain(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                               ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                               ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    Private Sub ReadResponse(ListaPuntos As List(Of CSTransform.CSPoint), serviceResponse As Perfil_JSON)
        ' One form is reused across calls until the user closes it. The close handler disposes it
        ' and clears the field, so the next call creates a new form.
        If IsNothing(formulario) Then
            formulario = New frmPerfil
            AddHandler formulario.FormClosed, AddressOf formulario_Closed
        End If

        Dim perfil As New List(Of DataPoint)
        ' The service must return at least two profile points. Otherwise its warning text, or the
        ' load error when it sends none (or an empty body), becomes the exception message.
        If serviceResponse?.elevationProfile IsNot Nothing AndAlso serviceResponse.elevationProfile.Count > 1 Then
            Dim distancia As Double
            Dim altura As Double
            For Each profile In serviceResponse.elevationProfile
                distancia = profile.distance
                altura = profile.height
                ' Heights at or below -9000 are left out of the chart.
                If altura > -9000 Then perfil.Add(New DataPoint(distancia, altura))
            Next

            If perfil.Count > 0 Then
                formulario.SetPerfil(perfil, pLang)
            Else
                If ListaPuntos.Count > 0 Then
                    Throw New IO.InvalidDataException(pLang.getText4Key("TerrainProfile.ERROR.WrongCoordinates"))
                Else
                    Throw New IO.InvalidDataException(pLang.getText4Key("TerrainProfile.ERROR.LoadError"))
                End If
            End If
            ' The event is raised only after the chart data has been set on the form.
            RaiseEvent ProfileFinished(formulario)
        Else
            Throw New InvalidCastException(If(serviceResponse?.info?.messages?.warning, pLang.getText4Key("TerrainProfile.ERROR.LoadError")))
        End If

    End Sub

    Private Sub formulario_Closed()
        formulario.Dispose()
        formulario = Nothing
    End Sub

End Class


''' <summary>
''' JSON 
''' ESTRUCTURA
''' </summary>
Public Class Perfil_JSON
    Public Property info As Info
    Public Property coordinates As String
    Public Property srs As String
    Public Property precision As Integer
    Public Property elevationProfile As List(Of ElevationProfile)
End Class

Public Class Info
    Public Property messages As Messages
    Public Property metadata As Metadata
    Public Property responseTime As ResponseTime
End Class

Public Class Messages
    Public Property method As Method
    Public Property warning As String
End Class

Public Class Method
    Public Property type As String
    Public Property url As String
End Class

Public Class Metadata
    Public Property altimetryData As String
    Public Property altimetryDataUrl As String
    Public Property altimetryUnits As String
    Public Property distanceUnits As String
End Class

Public Class ResponseTime
    Public Property time As Double
    Public Property units As String
End Class

Public Class ElevationProfile
    Public Property distance As Double
    Public Property height As Double
End Class
