Imports System.Windows.Forms
Imports ConfigLoader
Imports G_Irudia

Public Class SearchesTests
    ''' <summary>
    ''' These hold the arguments of the last SearchMade and stay Nothing until OK raises it.
    ''' </summary>
    Private Made As Double()
    Private MadeSRS As String

    Private Function Prepared() As ctlSearches
        If Not Config.IsConfigLoaded Then Config.LoadConfig()
        Dim ctl As New ctlSearches
        ' The handler is attached before Prepare(1) so no SearchMade is missed.
        AddHandler ctl.SearchMade, Sub(X1, Y1, X2, Y2, SRS)
                                       Made = {X1, Y1, X2, Y2}
                                       MadeSRS = SRS
                                   End Sub
        ctl.Prepare(1)
        Return ctl
    End Function

    Private Function Level(ctl As ctlSearches, n As Integer) As ComboBox
        ' Searches nested controls for "cbLevel" plus the level number. If none is found, indexing
        ' the empty result throws.
        Return ctl.Controls.Find("cbLevel" & n, True)(0)
    End Function

    Private Sub ClickOK(ctl As ctlSearches)
        CType(ctl.Controls.Find("btOK", True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub SecondLevelListsThePlacesOfTheChosenProvince()
        Dim ctl = Prepared()
        Assert.Equal(3, Level(ctl, 1).Items.Count)
        ' Level 2 stays empty until a province is chosen in level 1.
        Assert.Empty(Level(ctl, 2).Items)
        Level(ctl, 1).SelectedIndex = 2
        Assert.Equal({"Bilbao", "Getxo"}, Level(ctl, 2).Items.Cast(Of String))
        Level(ctl, 1).SelectedIndex = 0
        ' Each change of province refills level 2 with only that province's places.
        Assert.Equal({"Vitoria-Gasteiz"}, Level(ctl, 2).Items.Cast(Of String))
    End Sub

    <Fact>
    Public Sub OKGivesTheChosenPlacesBoxAndEPSG()
        Dim ctl = Prepared()
        Level(ctl, 1).SelectedIndex = 0
        Level(ctl, 2).SelectedIndex = 0
        ClickOK(ctl)
        ' The place's box comes back in degrees, with the search's EPSG given as text.
        Assert.Equal({-2.75, 42.8, -2.6, 42.89}, Made)
        Assert.Equal("4326", MadeSRS)
    End Sub

    <Fact>
    Public Sub ChangingTheProvinceDropsTheMunicipality()
        Dim ctl = Prepared()
        Level(ctl, 1).SelectedIndex = 2
        Level(ctl, 2).SelectedIndex = 1
        Level(ctl, 1).SelectedIndex = 1
        ClickOK(ctl)
        ' With the municipality dropped, OK reports the box of the province alone, in EPSG 25830.
        Assert.Equal({550000.0, 4750000.0, 600000.0, 4800000.0}, Made)
        Assert.Equal("25830", MadeSRS)
    End Sub

    <Fact>
    Public Sub CancelRaisesSearchCancelled()
        Dim ctl = Prepared()
        Dim cancelled As Boolean = False
        AddHandler ctl.SearchCancelled, Sub() cancelled = True
        CType(ctl.Controls.Find("btCancel", True)(0), Button).PerformClick()
        Assert.True(cancelled)
    End Sub
End Class
