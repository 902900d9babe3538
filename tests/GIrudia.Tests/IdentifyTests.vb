Imports System.Data
Imports System.Windows.Forms
Imports ConfigLoader
Imports G_Irudia
Imports OgcConnector

' Against the local MapServer (stubs/services/start.sh). At 200 m a pixel over 510000,4725000-530000,4745000,
' column 50 row 15 is 520000,4742000 (North and Lake One); row 75 is 520000,4730000 (no feature).
Public Class IdentifyTests
    Private Function Request(version As String, box As BoundingBox, row As Integer) As getFeatureInfo
        Dim gFI As New getFeatureInfo(New OgcConnection("http://127.0.0.1:8480/cgi-bin/wms?version=" & version))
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

    Private Function Identify(row As Integer, Optional finished As featureInfoResponse.IdentFinishedEventHandler = Nothing) As featureInfoResponse
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Dim box As New BoundingBox(510000, 4725000, 530000, 4745000, "EPSG:25830")
        Dim dialog As New featureInfoResponse(Request("1.3.0", box, row), New List(Of String) From {"municipalities", "lakes"}, False)
        If finished IsNot Nothing Then AddHandler dialog.IdentFinished, finished
        dialog.DoNewIdent()
        Return dialog
    End Function

    <Fact>
    Public Sub Url130_SendsCrs_IJ_AndLatitudeFirstFor4326()
        Dim url As String = Request("1.3.0", New BoundingBox(-3, 43, -2, 44, "EPSG:4326"), 15).ToUrlEncodedString
        Assert.Contains("&crs=EPSG:4326&bbox=43,-3,44,-2&", url)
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
End Class
