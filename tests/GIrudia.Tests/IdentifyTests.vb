Imports System.Data
Imports System.Windows.Forms
Imports ConfigLoader
Imports G_Irudia
Imports OgcConnector

' Against the local MapServer (stubs/services/start.sh). At 200 m a pixel over 510000,4725000-530000,4745000,
' column 50 row 15 is 520000,4742000 (North and Lake One); row 75 is 520000,4730000 (no feature).
Public Class IdentifyTests
    ''' <summary>
    ''' Builds a query for a 100x100 image at column 50 and the given row, asking for one feature as
    ''' XML. The version is appended straight to the URL, so the URL must end in "?" or "&amp;".
    ''' </summary>
    Private Function Request(version As String, box As BoundingBox, row As Integer, Optional url As String = "http://127.0.0.1:8480/cgi-bin/wms?") As getFeatureInfo
        Dim gFI As New getFeatureInfo(New OgcConnection(url & "version=" & version))
        gFI.BBox = box
        gFI.Width = 100
        gFI.Height = 100
        gFI.X_Pix = 50
        gFI.Y_Pix = row
        gFI.Info_Format = "text/xml"
        gFI.Feature_Count = 1
        gFI.Exceptions_Format = "XML"
        gFI.Query_Layers.Add("~")
        Return gFI
    End Function

    Private Function Identify(row As Integer, Optional finished As featureInfoResponse.IdentFinishedEventHandler = Nothing, Optional url As String = "http://127.0.0.1:8480/cgi-bin/wms?") As featureInfoResponse
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Dim box As New BoundingBox(510000, 4725000, 530000, 4745000, "EPSG:25830")
        ' Both layer names are passed to the dialog, and the later test expects one result table
        ' per layer that answers.
        Dim dialog As New featureInfoResponse(Request("1.3.0", box, row, url), New List(Of String) From {"municipalities", "lakes"}, False)
        ' The handler is attached before DoNewIdent. The tests read the results as soon as
        ' DoNewIdent returns, so they expect the query to have finished by then.
        If finished IsNot Nothing Then AddHandler dialog.IdentFinished, finished
        dialog.DoNewIdent()
        Return dialog
    End Function

    <Fact>
    Public Sub Url130_SendsCrs_IJ_AndLatitudeFirstFor4326()
        Dim url As String = Request("1.3.0", New BoundingBox(-3, 43, -2, 44, "EPSG:4326"), 15).ToUrlEncodedString
        ' With 1.3.0 and EPSG:4326 the BBOX goes latitude first, so -3,43,-2,44 is sent as
        ' 43,-3,44,-2 with crs.
        Assert.Contains("&crs=EPSG:4326&bbox=43,-3,44,-2&", url)
        ' Version 1.3.0 names the pixel i and j and sends no x.
        Assert.Contains("&i=50&j=15&", url)
        Assert.DoesNotContain("&x=", url)
    End Sub

    <Fact>
    Public Sub Url111_SendsSrs_XY_AndLongitudeFirst()
        Dim url As String = Request("1.1.1", New BoundingBox(-3, 43, -2, 44, "EPSG:4326"), 15).ToUrlEncodedString
        Assert.Contains("&srs=EPSG:4326&bbox=-3,43,-2,44&", url)
        Assert.Contains("&x=50&y=15&", url)
    End Sub

    <Fact>
    Public Sub Identify_GivesATablePerAnsweringLayer_WithoutHiddenAndWithRenamedFields()
        Dim dialog = Identify(15)
        Assert.True(dialog.WasOK)
        dialog.ShowIdentResult()
        ' The results grid "dgInfo" is bound to a DataSet with one table per answering layer.
        Dim tables = CType(CType(dialog.Controls.Find("dgInfo", True)(0), DataGridView).DataSource, DataSet).Tables
        Assert.Equal(2, tables.Count)
        ' The shipped settings hide "code" and rename "name" to "Nombre" (es) or "Name" (en).
        Assert.Equal({If(Config.ActLang = "es", "Nombre", "Name")}, tables(0).Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal("North", tables(0).Rows(0)(0))
        Assert.Equal("Lake One", tables(1).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Identify_OnNoFeature_ReportsNoResults()
        Dim dialog = Identify(75)
        Assert.False(dialog.WasOK)
        ' With no feature under the point, WasOK is False and the status holds the localized
        ' NoResults text.
        Assert.Equal(Config.Lang.getText4Key("FeatureInfo.NoResults"), dialog.StatusMessage)
    End Sub

    ' A point below the image (row 150 of 100) makes MapServer answer with a service exception report.
    <Fact>
    Public Sub Identify_OnServiceException_StillRaisesIdentFinished_WithQueryError()
        Dim finished As featureInfoResponse = Nothing
        Dim dialog = Identify(150, Sub(sender) finished = sender)
        Assert.Same(dialog, finished)
        Assert.False(finished.WasOK)
        Assert.Equal(Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError"), finished.StatusMessage)
    End Sub

    ''' <summary>A server with the local WMS's capabilities that answers feature info with Body.</summary>
    Private Shared Function Server(ContentType As String, Body As String) As FixedAnswerServer
        ' The real capabilities are fetched from the local WMS, so the connection sees its true
        ' layers while feature info comes from the fixed Body.
        Dim Capabilities = New Net.WebClient().DownloadString("http://127.0.0.1:8480/cgi-bin/wms?SERVICE=WMS&REQUEST=GetCapabilities&VERSION=1.3.0")
        Return New FixedAnswerServer(ContentType, Body, Capabilities)
    End Function

    <Fact>
    Public Sub Identify_TakesXmlWhoseContentTypeNamesItsCharset()
        ' The content type carries a charset parameter, and the answer must still be read as XML.
        Using Answer = Server("text/xml; charset=UTF-8", "<FeatureInfoResponse><FIELDS name=""North"" code=""1""/></FeatureInfoResponse>")
            Assert.True(Identify(15, url:=Answer.Url & "?").WasOK)
        End Using
    End Sub

    ' The server is closed once the connection has read its capabilities, so the query finds no one.
    <Fact>
    Public Sub Identify_OnNetworkFailure_RaisesIdentFinished_WithQueryError()
        Dim finished As featureInfoResponse = Nothing
        Dim dialog As featureInfoResponse
        Using Answer = Server("text/xml", "")
            Dim box As New BoundingBox(510000, 4725000, 530000, 4745000, "EPSG:25830")
            ' The dialog is built while the server is still up, so it can read the capabilities.
            ' DoNewIdent only runs after Dispose has closed the server.
            dialog = New featureInfoResponse(Request("1.3.0", box, 15, Answer.Url & "?"), New List(Of String) From {"municipalities"}, False)
        End Using
        AddHandler dialog.IdentFinished, Sub(sender) finished = sender
        dialog.DoNewIdent()
        Assert.Same(dialog, finished)
        Assert.False(finished.WasOK)
        Assert.Equal(Config.Lang.getText4Key("FeatureInfo.ERROR.QueryError"), finished.StatusMessage)
    End Sub
End Class
