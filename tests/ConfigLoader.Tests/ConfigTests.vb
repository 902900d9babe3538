Imports ConfigLoader

' getServiceBox and the WMTS ActSRID need the local services (stubs/services/start.sh).
Public Class ConfigTests
    ''' <summary>
    ''' The settings file that Save rewrites. The first test restores its shipped text afterwards.
    ''' </summary>
    Private ReadOnly SettingsFile As String = Config.getMyPath & "config" & IO.Path.DirectorySeparatorChar & "config.xml"

    <Fact>
    Public Sub UserChanges_AreReadBack_AfterANewLoad()
        ' The shipped text is kept so that Finally can write it back even when an assert fails,
        ' and later tests then load the original settings.
        Dim Shipped As String = IO.File.ReadAllText(SettingsFile)
        Try
            Config.LoadConfig()
            Assert.Equal("es", Config.ActLang)
            Config.Lang = New Internationalization.Language("en")
            Config.ActServiceID = 2
            Config.AutoRequest = Not Config.AutoRequest
            Config.UseProxy = True
            Config.ProxyServer = "127.0.0.1"
            Config.ProxyPort = "3128"
            Config.ProxyUser = "someone"
            Config.ProxyPwd = "s3cret"
            Config.Save()
            ' The password must not appear as plain text in the saved file, yet the reload below
            ' must give it back unchanged.
            Assert.DoesNotContain("s3cret", IO.File.ReadAllText(SettingsFile))
            ' The expected values are captured before reloading. AutoRequest is toggled so that a
            ' value which is not saved would show up as a mismatch.
            Dim Expected = Tuple.Create(Config.AutoRequest, Config.ProxyServer, Config.ProxyPort, Config.ProxyUser)
            Config.LoadConfig()
            Assert.Equal("en", Config.ActLang)
            ' The saved service 2 must come back as active, and its active map is named "Base
            ' map".
            Assert.Equal("Base map", Config.ActMap.Name)
            Assert.True(Config.UseProxy)
            Assert.Equal(Expected, Tuple.Create(Config.AutoRequest, Config.ProxyServer, Config.ProxyPort, Config.ProxyUser))
            Assert.Equal("s3cret", Config.ProxyPwd)
        Finally
            IO.File.WriteAllText(SettingsFile, Shipped)
        End Try
    End Sub

    <Fact>
    Public Sub ActSRID_IsTheMapsSrsNumber_OrForWMTS_ItsTileSourceSrsNumber()
        Config.LoadConfig()
        Config.ActServiceID = 1
        Assert.Equal(25830, Config.ActSRID)
        ' The WMTS map's SRS is its tile matrix set "EPSG25830"; its tile source's SRS is urn:...:25830.
        Config.ActServiceID = 2
        Assert.Equal(25830, Config.ActSRID)
    End Sub

    <Fact>
    Public Sub ServiceBox_OfTheActiveWMSAndWMTSMap_ComesFromTheirServices()
        Config.LoadConfig()
        ' The WMS service 1 and the WMTS service 2 must both give the same box, written with "; "
        ' between the values.
        For Each ServiceID As Integer In {1, 2}
            Config.ActServiceID = ServiceID
            Dim Box As OGCConnections.BoundingBox = Config.getServiceBox
            Assert.Equal("500000; 4700000; 560000; 4760000", Box.toString("; "))
        Next
    End Sub

    <Fact>
    Public Sub ClearCurrentMapCache_DropsOnlyTheActiveMapsTiles()
        Config.LoadConfig()
        ' After LoadConfig the active map's tile folder is "1_1", here holding one tile file.
        ' "2_1" must survive the clear and is removed by the test itself.
        IO.Directory.CreateDirectory(Config.TempPath & "1_1")
        IO.File.WriteAllText(Config.TempPath & "1_1" & IO.Path.DirectorySeparatorChar & "0_0_0.png", "")
        IO.Directory.CreateDirectory(Config.TempPath & "2_1")
        Config.clearCurrentMapCache()
        Assert.False(IO.Directory.Exists(Config.TempPath & "1_1"))
        Assert.True(IO.Directory.Exists(Config.TempPath & "2_1"))
        IO.Directory.Delete(Config.TempPath & "2_1", True)
    End Sub
End Class
