Imports DynamicSearches

Public Class SearchesTests
    ''' <summary>
    ''' Resolves a folder beside the test assembly, so the "data" and "searches" folders must be
    ''' copied to the build output for these tests to find them.
    ''' </summary>
    Private Shared Function Folder(name As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(GetType(SearchesTests).Assembly.Location), name)
    End Function

    <Fact>
    Public Sub Loads_Nested_Levels_And_Relations()
        Dim all As New Searches(Folder("data"))
        Assert.Equal(2, all.Count)
        ' Searches is indexed from 1: the first search is visible and the second is not.
        Dim s As Search = all(1)
        Assert.True(s.Visible)
        Assert.False(all(2).Visible)
        Assert.Equal("Places", s.Traductions("en"))
        Assert.Equal(3, s.NumLevels)
        Assert.Equal("Town", s.Levels(2)("en"))
        ' Relations are keyed by code and nest through Relateds, "r" then "m" then "s", one step
        ' per level of the three-level search.
        Dim region = s.Relations("r")
        Assert.Equal(3, region.BoundingBox.XMax)
        Dim town = region.Relateds("m")
        Assert.Equal(4326, town.EPSG)
        Assert.Equal(-2.5, town.BoundingBox.XMin)
        Assert.Equal(42.5, town.BoundingBox.YMin)
        Assert.Equal("S", town.Relateds("s").Names("en"))
    End Sub

    <Fact>
    Public Sub Shipped_Searches_Load()
        Dim s As Search = (New Searches(Folder("searches")))(1)
        Assert.Equal(2, s.NumLevels)
        Assert.True(s.Traductions.ContainsKey("es") AndAlso s.Traductions.ContainsKey("en"))
        Dim vitoria = s.Relations("01").Relateds("01059")
        Assert.Equal(4326, vitoria.EPSG)
        ' Entries of the same search can carry different EPSG codes: 4326 for "01059" and 25830
        ' for "48020".
        Assert.Equal(25830, s.Relations("48").Relateds("48020").EPSG)
    End Sub
End Class
