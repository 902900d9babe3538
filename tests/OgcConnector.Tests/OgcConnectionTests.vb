Imports System.Configuration
Imports System.IO
Imports System.Net
Imports OgcConnector
Imports OgcConnector.Capabilities
Imports OgcConnector.Exceptions

Public Class OgcConnectionTests
    ' The samples are trimmed MapServer 8 answers, read through OgcConnection from file:// URLs.
    Private Shared Function Connect(file As String) As OgcConnection
        ' Path.Combine gives a file path, and wrapping it in a Uri turns it into a file URL that
        ' OgcConnection opens like any other address.
        Return New OgcConnection(New Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file)).AbsoluteUri)
    End Function

    <Fact>
    Public Sub Reads_Wms111_Capabilities()
        Dim caps As OgcCapabilities = Connect("wms111.xml").Capabilities
        Assert.Equal("1.1.1", caps.Version)
        Dim root As Layer = caps.Capability.Layer
        ' SRS lists the codes in document order.
        Assert.Equal({"EPSG:25830", "EPSG:23030", "EPSG:4326"}, root.SRS)
        ' GetBySRID takes the bare code, without the EPSG: prefix.
        Assert.Equal(4800000, root.BoundingBoxes.GetBySRID("25830").MaxY)
        Assert.Equal(-3, root.BoundingBoxes.GetBySRID("4326").MinX)
        ' In 1.1.1 the geographic box is tagged EPSG:4326; the 1.3.0 sample below gives CRS:84
        ' instead.
        Assert.Equal("EPSG:4326", root.LatLonBoundingBox.SRS)
        ' The named layer is two levels below the root layer.
        Dim zones As Layer = root.Layers(0).Layers(0)
        Assert.Equal("zones", zones.Name)
        Assert.True(zones.Queryable)
        Assert.Equal(520000, zones.BoundingBoxes.GetBySRID("25830").MaxX)
        ' Operations is indexed by OperationName.
        Dim getMap As Operation = caps.Capability.Request.Operations(OperationName.GetMap)
        Assert.Equal({"image/png", "image/jpeg"}, getMap.Formats)
        ' The GET online resource is kept as written, including its trailing question mark.
        Assert.Equal("http://127.0.0.1:8080/cgi-bin/wms?", getMap.HttpGetOnlineResource)
        Assert.Equal("application/vnd.ogc.se_xml", caps.Capability.ExceptionFormats(0))
        Dim contact As ContactInformation = caps.Service.ContactInformation
        Assert.Equal("Ane", contact.ContactPersonPrimary.ContactPerson)
        Assert.Equal("Org", contact.ContactPersonPrimary.ContactOrganization)
        ' The address parts are separate fields, and joining them with spaces checks all five at
        ' once.
        Assert.Equal("Kalea 1 48001 Bilbo Bizkaia ES", String.Join(" ", contact.ContactAddress.Address, contact.ContactAddress.PostCode,
            contact.ContactAddress.City, contact.ContactAddress.StateOrProvince, contact.ContactAddress.Country))
    End Sub

    <Fact>
    Public Sub Reads_Wms130_Capabilities_With_Latitude_First_Boxes()
        Dim caps As OgcCapabilities = Connect("wms130.xml").Capabilities
        Assert.Equal("1.3.0", caps.Version)
        Dim root As Layer = caps.Capability.Layer
        Assert.Equal({"EPSG:25830", "EPSG:23030", "EPSG:4326"}, root.SRS)
        ' EPSG:4326 is written latitude first in 1.3.0 and read back into x = longitude.
        Dim geo As BoundingBox = root.BoundingBoxes.GetBySRID("4326")
        Assert.Equal(-3, geo.MinX)
        Assert.Equal(43.352855, geo.MaxY)
        Assert.Equal("CRS:84", root.LatLonBoundingBox.SRS)
        Assert.Equal(-1.766188, root.LatLonBoundingBox.MaxX)
        Assert.Equal(42.542131, root.Layers(0).Layers(0).LatLonBoundingBox.MinY)
        ' This sample lists only two operations.
        Assert.Equal(2, caps.Capability.Request.Operations.Count)
        ' In 1.3.0 the exception formats are short names, not the MIME type found in 1.1.1.
        Assert.Equal({"XML", "INIMAGE", "BLANK"}, caps.Capability.ExceptionFormats)
        Assert.Equal("Bizkaia", caps.Service.ContactInformation.ContactAddress.StateOrProvince)
    End Sub

    <Fact>
    Public Sub Service_Exception_Report_Throws_Server_Message()
        ' The exception comes out of the constructor, which reads the capabilities at once, and
        ' the server's text is prefixed with "OGC Server - ".
        Dim ex As OgcServerException = Assert.Throws(Of OgcServerException)(Function() Connect("exception.xml"))
        Assert.StartsWith("OGC Server - msWMSLoadGetMapParams(): WMS server error. Invalid layer(s)", ex.Message)
    End Sub

    <Fact>
    Public Sub Local_MapServer_Gives_A_Png_Map()
        ' This test needs the WmsUrl app setting and a map server running at that address.
        Dim conn As New OgcConnection(ConfigurationManager.AppSettings("WmsUrl"))
        Dim root As Layer = conn.Capabilities.Capability.Layer
        ' The request is for a 64 by 64 pixel PNG covering the root layer's EPSG:25830 box.
        Dim request As New OgcMapRequest(64, 64, root.BoundingBoxes.GetBySRID("25830"), "image/png")
        request.AddLayer(root.Name)
        Dim png As Byte() = conn.GetMap(request)
        ' Only the first four bytes are compared, so the test checks the image header rather than
        ' its pixels.
        Assert.Equal({137, 80, 78, 71}, png.Take(4).Select(Function(b) CInt(b)))
    End Sub

    <Fact>
    Public Sub Unlisted_Operation_Raises_The_Connector_Exception()
        ' wms111.xml lists GetMap only, so a GetCapabilities request is refused before it is sent.
        Dim conn As OgcConnection = Connect("wms111.xml")
        Assert.Throws(Of OgcConnectorException)(Function() conn.Send(New OgcCapabilitiesRequest(ServiceType.WMS)))
        ' Both overloads of Send, with and without the Boolean, check the operation list first.
        Assert.Throws(Of OgcConnectorException)(Function() conn.Send(New OgcCapabilitiesRequest(ServiceType.WMS), True))
    End Sub

    <Fact>
    Public Sub Exception_Report_Closes_The_Response()
        ' A failed request's answer is released too, or its connection stays taken.
        Dim conn As OgcConnection = Connect("wms111.xml")
        Dim answer As WebResponse = WebRequest.Create(New Uri(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "exception.xml"))).GetResponse()
        ' The stream is taken before Receive so that its state can still be checked after the
        ' exception.
        Dim body As Stream = answer.GetResponseStream()
        Assert.Throws(Of OgcServerException)(Function() conn.Receive(answer))
        ' A closed stream reports CanRead as False, which shows that Receive closed the response
        ' before throwing.
        Assert.False(body.CanRead)
    End Sub

    <Fact>
    Public Sub Layer_Title_Is_Not_Taken_From_Its_Attribution()
        Dim zones As Layer = Connect("wms130.xml").Capabilities.Capability.Layer.Layers(0).Layers(0)
        Assert.Equal("zones", zones.Name)
        ' The title is taken from the layer's own Title element.
        Assert.Equal("Zones", zones.Title)
    End Sub

    <Fact>
    Public Sub Reads_Service_Access_Constraints()
        Dim service As Service = Connect("wms130.xml").Capabilities.Service
        ' Fees and access constraints are read as plain text from the Service section.
        Assert.Equal("none", service.Fees)
        Assert.Equal("Attribution required", service.AccessContraints)
    End Sub
End Class
