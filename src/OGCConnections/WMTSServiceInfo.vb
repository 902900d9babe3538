''' <summary>
''' Class holding information on WMTS Service
''' </summary>
Public Class WMTSServiceInfo
    Private pURL As String
    Private pServiceCapabilities As BruTile.Wmts.Generated.Capabilities
    Private pTileSources As IEnumerable(Of BruTile.ITileSource) = Nothing

    ''' <summary>
    ''' The address is fetched over the web when it starts with "http" in any letter case, which
    ''' includes https. Any other value is opened as a local file path.
    ''' </summary>
    Sub New(URL As String, ByVal ProxySettings As OgcConnector.ProxySettings)
        pURL = URL
        Dim capabStream As IO.MemoryStream = Nothing
        If URL.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) Then
            Dim wr = Net.WebRequest.Create(URL)
            Dim response As Net.HttpWebResponse = Nothing
            ' The first request is sent exactly as given. Its exception is swallowed so the retry
            ' below can add the GetCapabilities parameters, unless the address already has them.
            Try
                response = wr.GetResponse
            Catch ex As Exception When URL.IndexOf("request=getcapabilities", StringComparison.InvariantCultureIgnoreCase) < 0
            End Try
            ' The retry happens only when the first request produced no response and the address
            ' does not already contain request=getcapabilities.
            If IsNothing(response) And URL.IndexOf("request=getcapabilities", StringComparison.InvariantCultureIgnoreCase) < 0 Then
                Dim querySeparator As String
                ' A base address with no query gets "?service=wmts&request=getcapabilities"
                ' appended. One that already has a query, such as "?key=1", gets
                ' "&service=wmts&request=getcapabilities" appended.
                If URL.IndexOf("?", StringComparison.InvariantCultureIgnoreCase) < 0 Then
                    querySeparator = "?"
                Else : querySeparator = "&"
                End If
                wr = Net.WebRequest.Create(URL & querySeparator & "service=wmts&request=getcapabilities")
                ' This second request is not wrapped, so its exceptions leave the constructor.
                response = wr.GetResponse
            End If
            ' The body is copied into memory and the network stream is closed before any parsing
            ' starts.
            capabStream = CopyAndClose(response.GetResponseStream)
        Else
            capabStream = CopyAndClose(IO.File.OpenRead(URL))
        End If

        If IsNothing(capabStream) = False Then
            'save capabilities bytes in memory
            Dim capabilities() As Byte = capabStream.ToArray
            capabStream.Dispose()

            Dim serializer As New Xml.Serialization.XmlSerializer(GetType(BruTile.Wmts.Generated.Capabilities))
            'deserializer reads bytes now, not a stream resource
            Using deserializeStream As New IO.MemoryStream(capabilities)
                Using reader As New IO.StreamReader(deserializeStream)
                    pServiceCapabilities = serializer.Deserialize(reader)
                End Using
            End Using

            Using parseStream As New IO.MemoryStream(capabilities)
                ' BruTile builds the tile sources used by every layer query. Extents reported by
                ' GetBBox are the ones this parse produced with Natural axis order.
                pTileSources = BruTile.Wmts.WmtsParser.Parse(parseStream, BruTile.Wmts.BoundingBoxAxisOrderInterpretation.Natural)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole input into memory, rewinds the copy to the start and closes the input. The
    ''' caller owns the returned stream. Empty input gives an empty stream.
    ''' </summary>
    Private Function CopyAndClose(inputStream As IO.Stream) As IO.Stream
      Const c_bufSize As Integer = 256
      Dim data((c_bufSize) - 1) As Byte
      Dim copy As New IO.MemoryStream

      Try
        Dim readSize As Integer = inputStream.Read(data, 0, c_bufSize)
        Do While readSize > 0
          copy.Write(data, 0, readSize)
          readSize = inputStream.Read(data, 0, c_bufSize)
        Loop
      Finally
        ' Closed even when a read fails; closing a response's stream also releases the response.
        inputStream.Close()
        inputStream.Dispose()
      End Try

      ' The stream is rewound so readers start at the first byte rather than at the end left by
      ' the writes.
      copy.Position = 0
      Return copy
    End Function

    ''' <summary>
    ''' The tile sources read from the capabilities: one per layer, tile matrix set and format.
    ''' </summary>
    Public ReadOnly Property TileSources As IEnumerable(Of BruTile.ITileSource)
        Get
            Return pTileSources
        End Get
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a System.Collections.Generic.List(Of String) object that
    ''' contains the names of layers in the service.
    ''' </summary>
    ''' <value>System.Collections.Generic.List(Of String) Object</value>
    ''' <remarks>.Net Framework 2.0 Object</remarks>
    Public ReadOnly Property GetLayers() As System.Collections.Generic.List(Of String)
        Get
            ' Several tile sources can share a layer name, one per tile matrix set or format, so
            ' names are deduplicated. IndexOf matches case-sensitively. The list is then sorted
            ' with the default string comparer.
            GetLayers = New System.Collections.Generic.List(Of String)
            For Each oSource As BruTile.ITileSource In pTileSources
                If GetLayers.IndexOf(oSource.Name) < 0 Then
                    GetLayers.Add(oSource.Name)
                End If
            Next
            GetLayers.Sort()
        End Get
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns an OGCConnections.BoundingBox object that
    ''' contains the bounding box of the layer in the service matching the specified SRS.
    ''' </summary>
    ''' <param name="LayerName">Name of layer for which to retrieve the bounding box.
    ''' Case-insensitive. No wildcards. Exact match only.</param>
    ''' <param name="SRS">String reference to the tile matrix set. No wildcards</param>
    ''' <value>OGCConnections.BoundingBox Object</value>
    Default Public ReadOnly Property GetBBox(ByVal LayerName As String, ByVal SRS As String) As BoundingBox
        Get
            ' Returns Nothing when no source matches. When several sources match, the last one
            ' wins. The layer name matches case-insensitively. SRS must equal the tile matrix set
            ' name exactly, including letter case.
            GetBBox = Nothing
            For Each oSource As BruTile.ITileSource In pTileSources
                If oSource.Name.Equals(LayerName, StringComparison.InvariantCultureIgnoreCase) = True Then
                    If oSource.Schema.Name.Equals(SRS) = True Then
                        GetBBox = New BoundingBox(oSource.Schema.Extent.MinX, oSource.Schema.Extent.MinY, oSource.Schema.Extent.MaxX, oSource.Schema.Extent.MaxY)
                    End If
                End If
            Next
        End Get
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a System.Collections.Generic.List(Of String) object that
    ''' contains the names of supported formats for the specified layer.
    ''' </summary>
    ''' <param name="LayerName">Name of layer for which to retrieve the formats
    ''' Case-insensitive. No wildcards. Exact match only.</param>
    ''' <returns>System.Collections.Generic.List(Of String) Object</returns>
    ''' <remarks>.Net Framework 2.0 Object</remarks>
    Public Function GetLayerFormats(ByVal LayerName As String) As System.Collections.Generic.List(Of String)
        ' Formats come back in source order without duplicates. An unknown layer gives an empty
        ' list.
        GetLayerFormats = New System.Collections.Generic.List(Of String)
        For Each oSource As BruTile.ITileSource In pTileSources
            If oSource.Name.Equals(LayerName, StringComparison.InvariantCultureIgnoreCase) = True Then
                If GetLayerFormats.IndexOf(oSource.Schema.Format) < 0 Then
                    GetLayerFormats.Add(oSource.Schema.Format)
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the tile matrix set names offered for the layer. These are the values GetBBox
    ''' accepts as SRS. An unknown layer gives an empty list.
    ''' </summary>
    Public Function GetLayerTileMatrixes(ByVal LayerName As String) As System.Collections.Generic.List(Of String)
        GetLayerTileMatrixes = New System.Collections.Generic.List(Of String)
        For Each oSource As BruTile.ITileSource In pTileSources
            If oSource.Name.Equals(LayerName, StringComparison.InvariantCultureIgnoreCase) = True Then
                If GetLayerTileMatrixes.IndexOf(oSource.Schema.Name) < 0 Then
                    GetLayerTileMatrixes.Add(oSource.Schema.Name)
                End If
            End If
        Next
    End Function

    Public Property URL() As String
        Get
            Return pURL
        End Get
        Set(ByVal Value As String)
            ' Every setter throws, so the object stays as the constructor read it.
            Throw New MethodAccessException
        End Set
    End Property
    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the service version.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property Version() As String
        Get
            Return pServiceCapabilities.version
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property
    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the service title.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property Title() As String
        Get
            ' Only the first language variant of the title is returned. A missing or empty title
            ' array gives "".
            If IsNothing(pServiceCapabilities.ServiceIdentification.Title) = False AndAlso pServiceCapabilities.ServiceIdentification.Title.Length > 0 Then
                Title = CType(pServiceCapabilities.ServiceIdentification.Title.GetValue(0), BruTile.Wmts.Generated.LanguageStringType).Value
            Else
                Title = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property
    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the service abstract.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property [Abstract]() As String
        Get
            ' Only the first language variant of the abstract is returned. A missing or empty
            ' array gives "".
            If IsNothing(pServiceCapabilities.ServiceIdentification.Abstract) = False AndAlso pServiceCapabilities.ServiceIdentification.Abstract.Length > 0 Then

                Abstract = CType(pServiceCapabilities.ServiceIdentification.Abstract.GetValue(0), BruTile.Wmts.Generated.LanguageStringType).Value
            Else
                Abstract = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the organization name
    ''' from the service.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property ContactOrganization() As String
        Get
            ' Missing provider data gives "" instead of Nothing, so callers can concatenate
            ' without checks.
            If IsNothing(pServiceCapabilities.ServiceProvider) = False AndAlso String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ProviderName) = False Then
                ContactOrganization = pServiceCapabilities.ServiceProvider.ProviderName
            Else
                ContactOrganization = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the name of the contact person
    ''' from the service.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property ContactPerson() As String
        Get
            If IsNothing(pServiceCapabilities.ServiceProvider) = False AndAlso _
                    IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False AndAlso _
                    String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.IndividualName) = False Then
                ContactPerson = pServiceCapabilities.ServiceProvider.ServiceContact.IndividualName
            Else
                ContactPerson = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a String object representing the position of the
    ''' contact person.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property ContactPosition() As String
        Get
            If IsNothing(pServiceCapabilities.ServiceProvider) = False AndAlso _
                    IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False AndAlso _
                    IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.Role) = False Then
                ' Role is an object, so its Value is returned rather than Role itself.
                ContactPosition = pServiceCapabilities.ServiceProvider.ServiceContact.Role.Value
            Else
                ContactPosition = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property

    Public Property ContactElectronicMailAddress() As String
        Get
            ' GetUpperBound(0) >= 0 means the array holds at least one element. Only the first
            ' e-mail address is returned.
            If (IsNothing(pServiceCapabilities.ServiceProvider) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.ElectronicMailAddress) = False) _
                            AndAlso (pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.ElectronicMailAddress.GetUpperBound(0) >= 0) Then
                ContactElectronicMailAddress = pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.ElectronicMailAddress(0)
            Else
                ContactElectronicMailAddress = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property
    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the contact's voice telephone
    ''' number.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property ContactVoiceTelephone() As String
        Get
            ' Only the first voice number is returned. An absent or empty array gives "".
            If (IsNothing(pServiceCapabilities.ServiceProvider) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Voice) = False) _
                            AndAlso (pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Voice.GetUpperBound(0) >= 0) Then
                ContactVoiceTelephone = pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Voice(0)
            Else
                ContactVoiceTelephone = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property

    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the contact's facsimiles telephone
    ''' number.
    ''' </summary>
    ''' <value>String Object</value>
    Public Property ContactFacsimileTelephone() As String
        Get
            ' Only the first fax number is returned. An absent or empty array gives "".
            If (IsNothing(pServiceCapabilities.ServiceProvider) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Facsimile) = False) _
                            AndAlso (pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Facsimile.GetUpperBound(0) >= 0) Then
                ContactFacsimileTelephone = pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Phone.Facsimile(0)
            Else
                ContactFacsimileTelephone = ""
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property
    ''' <summary>
    ''' SERVICEINFO - Returns a String object containing the contact's mailing
    ''' address
    ''' </summary>
    ''' <value>String Object</value>
    Public Property Address() As String
        Get

            ' Lines are built in this order: delivery point with postal code, then city and area,
            ' then country. For DeliveryPoint "D", PostalCode "P", City "C", AdministrativeArea
            ' "R" and Country "N", the result is "D P", a newline, "C(R)", a newline, then "N".
            Address = ""
            If (IsNothing(pServiceCapabilities.ServiceProvider) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo) = False) _
                            AndAlso (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address) = False) Then
                If (IsNothing(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.DeliveryPoint) = False) Then
                    ' Only the first delivery point is used. Trim drops the trailing space when
                    ' PostalCode is empty. When DeliveryPoint is Nothing, the text begins with a
                    ' line break.
                    Address = (pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.DeliveryPoint(0) & " " & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.PostalCode).Trim
                End If
                ' With both city and area present, the area follows the city in parentheses with
                ' no space. With only one present, it stands alone on its line.
                If Not String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.City) _
                                AndAlso Not String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.AdministrativeArea) Then
                    Address = Address & vbNewLine & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.City _
                            & "(" & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.AdministrativeArea & ")"
                ElseIf Not String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.City) Then
                    Address = Address & vbNewLine & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.City
                ElseIf Not String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.AdministrativeArea) Then
                    Address = Address & vbNewLine & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.AdministrativeArea
                End If
                If Not String.IsNullOrEmpty(pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.Country) Then
                    Address = Address & vbNewLine & pServiceCapabilities.ServiceProvider.ServiceContact.ContactInfo.Address.Country
                End If
            End If
        End Get
        Set(ByVal Value As String)
            Throw New MethodAccessException
        End Set
    End Property
End Class
