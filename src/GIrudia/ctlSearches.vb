Imports ConfigLoader
Imports DynamicSearches

Public Class ctlSearches
    Public Event SearchMade(X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, SRS As String)
    Public Event SearchCancelled()

    ''' <summary>
    ''' One combo per level of the prepared search. Each combo's Tag holds the places listed in it,
    ''' in item order.
    ''' </summary>
    Private cbLevels As New List(Of ComboBox)

    Public Sub Prepare(searchID As Integer)
        Dim srch As Search = Config.Searches(searchID)
        GroupBox1.Text = getText(srch.Traductions)
        For Each cb As ComboBox In cbLevels
            GroupBox1.Controls.Remove(cb)
        Next
        For Each lb As Label In GroupBox1.Controls.OfType(Of Label).ToList
            GroupBox1.Controls.Remove(lb)
        Next
        cbLevels.Clear()
        For lvl As Integer = 1 To srch.NumLevels
            Dim lb As New Label With {.AutoSize = True, .Location = New Point(6, 22 + (lvl - 1) * 27), .Text = getText(srch.Levels(lvl)) & ":"}
            Dim cb As New ComboBox With {.Name = "cbLevel" & lvl, .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(100, 19 + (lvl - 1) * 27), .Size = New Size(186, 21)}
            AddHandler cb.SelectedIndexChanged, AddressOf cbLevel_SelectedIndexChanged
            GroupBox1.Controls.Add(lb)
            GroupBox1.Controls.Add(cb)
            cbLevels.Add(cb)
        Next
        fillLevel(0, srch.Relations)
    End Sub

    ''' <summary>
    ''' Lists the places in the level's combo and empties every level below it.
    ''' </summary>
    Private Sub fillLevel(level As Integer, places As Dictionary(Of String, Relation))
        For l As Integer = level To cbLevels.Count - 1
            cbLevels(l).Items.Clear()
            cbLevels(l).Tag = Nothing
        Next
        If level >= cbLevels.Count Then Exit Sub
        cbLevels(level).Tag = places.Values.ToList
        For Each rel As Relation In places.Values
            cbLevels(level).Items.Add(getText(rel.Names))
        Next
    End Sub

    ''' <summary>
    ''' Text in the active language, or the first one given when it has none.
    ''' </summary>
    Private Function getText(texts As Dictionary(Of String, String)) As String
        If texts.ContainsKey(Config.ActLang) Then Return texts(Config.ActLang)
        Return texts.Values.FirstOrDefault
    End Function

    Private Function chosenPlace(level As Integer) As Relation
        If cbLevels(level).SelectedIndex < 0 Then Return Nothing
        Return cbLevels(level).Tag(cbLevels(level).SelectedIndex)
    End Function

    Private Sub cbLevel_SelectedIndexChanged(sender As Object, e As EventArgs)
        Dim level As Integer = cbLevels.IndexOf(sender)
        Dim rel As Relation = chosenPlace(level)
        If rel IsNot Nothing Then fillLevel(level + 1, rel.Relateds)
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        ' The deepest level with a place chosen gives the box.
        Dim rel As Relation = Nothing
        For l As Integer = 0 To cbLevels.Count - 1
            If chosenPlace(l) IsNot Nothing Then rel = chosenPlace(l)
        Next
        If rel Is Nothing Then Exit Sub
        RaiseEvent SearchMade(rel.BoundingBox.XMin, rel.BoundingBox.YMin, rel.BoundingBox.XMax, rel.BoundingBox.YMax, rel.EPSG.ToString)
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        RaiseEvent SearchCancelled()
    End Sub
End Class
