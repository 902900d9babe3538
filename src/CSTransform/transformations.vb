' Reprojects points with ProjNet, using WKT definitions looked up by SRID in srs/srs.xml beside
' the executing assembly. No state is kept: every lookup reloads and reparses that file through
' LoadXML. LoadXML also accepts HTTP sources and follows 301/302 redirects before parsing.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Reflection
Imports ProjNet

Module transformations

    Public Function transformPoint(PuntoOrigen As CSPoint, SRSDestino As String) As CSPoint
        ' A target without a colon is not transformed, and the same source object is returned.
        If SRSDestino.IndexOf(":") >= 0 Then
            Dim csFact As New ProjNet.CoordinateSystems.CoordinateSystemFactory()
            Dim csOrigen As ProjNet.CoordinateSystems.CoordinateSystem = csFact.CreateFromWkt(getWKT_from_SRID(PuntoOrigen.SRID))
            ' The target SRID is the text after the last colon, so "EPSG:3857" looks up 3857; the
            ' source uses the point's own SRID, including its 4326 fallback.
            Dim csDestino As ProjNet.CoordinateSystems.CoordinateSystem = csFact.CreateFromWkt(getWKT_from_SRID(SRSDestino.Split(":")(SRSDestino.Split(":").GetUpperBound(0))))
            Dim ctFact As New ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory()
            Dim tf As ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation = ctFact.CreateFromCoordinateSystems(csOrigen, csDestino)

            Dim coord() As Double = {PuntoOrigen.X, PuntoOrigen.Y}
            ' Transform returns the projected X at index 0 and Y at index 1.
            Dim res() As Double = tf.MathTransform.Transform(coord)

            ' The result keeps the full target string, so its SRID parses the same way as the
            ' source's.
            Return New CSPoint(res(0), res(1), SRSDestino)
        Else
            Return PuntoOrigen
        End If
    End Function

    Private Function getMyPath() As String
        Dim assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Cuts the file name after the last separator and keeps that separator, e.g.
        ' "C:\app\lib.dll" gives "C:\app\".
        Return assembly.Location.Substring(0, assembly.Location.Length - assembly.Location.Split(System.IO.Path.DirectorySeparatorChar)(assembly.Location.Split(System.IO.Path.DirectorySeparatorChar).GetUpperBound(0)).Length)
    End Function

    Private Function getFileName() As String
        Return System.IO.Path.Combine(getMyPath(), "srs", "srs.xml")
    End Function

    Private Function getWKT_from_SRID(SRID As Integer) As String
        Dim myNav As XPathNavigator = LoadXML(getFileName()).CreateNavigator
        myNav.MoveToRoot()
        ' Selects the wktf element whose sibling srid equals the number. If nothing matches,
        ' SelectSingleNode returns Nothing and reading Value throws.
        Return myNav.SelectSingleNode($"/reference_systems/srs/wktf[../srid='{SRID}']").Value
    End Function

    Friend Function p_getAvailableSRIDs() As Collection
        Dim ret As New Collection
        Dim myNav As XPathNavigator = LoadXML(getFileName()).CreateNavigator
        myNav.MoveToRoot()
        Dim srsNodes = myNav.Select("/reference_systems/srs")
        While srsNodes.MoveNext
            ' Each entry's value comes from an srs element nested inside the outer srs element.
            ret.Add(srsNodes.Current.SelectSingleNode("./srs").Value)
        End While
        Return ret
    End Function

    Public Function LoadXML(source As String) As XPathDocument
        Try
            If source.StartsWith("HTTP", StringComparison.InvariantCultureIgnoreCase) Then
                Using client As New System.Net.Http.HttpClient()
                    Dim message As New System.Net.Http.HttpRequestMessage(System.Net.Http.HttpMethod.Get, source)
                    ' ResponseHeadersRead lets the status be checked before the body is read.
                    Dim response As System.Net.Http.HttpResponseMessage = client.SendAsync(message, System.Net.Http.HttpCompletionOption.ResponseHeadersRead).Result
                    ' Redirects are followed through the Location header until the status is
                    ' neither 301 nor 302.
                    While response.StatusCode = System.Net.HttpStatusCode.Moved Or response.StatusCode = System.Net.HttpStatusCode.Found
                        Dim url As String = response.Headers.Location.ToString
                        message = New System.Net.Http.HttpRequestMessage(System.Net.Http.HttpMethod.Get, url)
                        response = (client.SendAsync(message).Result) ' This connects to the new URL.
                    End While
                    Using stream As System.IO.Stream = response.Content.ReadAsStreamAsync().Result
                        LoadXML = New XPathDocument(stream)
                    End Using
                End Using
            Else
                ' Any other source is passed to XPathDocument as a file path or URI.
                LoadXML = New XPathDocument(source)
            End If
        Catch ex As Exception
            ' Any failure shows a modal message box and is then thrown on, since every caller reads
            ' the document at once.
            MsgBox("ERROR", MsgBoxStyle.ApplicationModal)
            Throw
        End Try
    End Function

End Module
