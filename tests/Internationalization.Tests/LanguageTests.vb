Imports System.Windows.Forms
Imports Internationalization

Public Class LanguageTests
    <Fact>
    Public Sub Shipped_Languages_Are_Listed_And_Load()
        ' The available languages come back as the first table of a DataSet, one row per language
        ' with its code in "LangCode".
        Dim codes = Language.getAvailables().Tables(0).Rows.Cast(Of Data.DataRow)().Select(Function(r) r("LangCode").ToString).ToList()
        Assert.Contains("es", codes)
        Assert.Contains("en", codes)
        ' Every shipped file loads: a duplicate key would throw here.
        For Each code In codes
            Assert.Equal(code, New Language(code).LanguageCode)
        Next
        ' The uppercase code "ES" loads the same Spanish texts.
        Assert.Equal("Mapas", New Language("ES").getText4Key("main.maps"))
    End Sub

    <Fact>
    Public Sub Missing_Key_Returns_The_Key_And_Unknown_Language_Throws()
        ' An unknown key returns the key text itself.
        Assert.Equal("no.such.key", New Language("en").getText4Key("no.such.key"))
        ' Assert.Throws requires the exact type Exception, not a subclass of it.
        Assert.Throws(Of Exception)(Function() New Language("xx"))
    End Sub

    <Fact>
    Public Sub SetTexts_Uses_Tags_Nested_Controls_And_Tooltips()
        Dim parent As New Panel, inner As New Panel
        Dim maps As New Label With {.Tag = "main.maps"}
        Dim nested As New Button With {.Tag = "main.actualmap"}
        Dim missing As New Label With {.Tag = "no.such.key", .Text = "old"}
        parent.Controls.Add(maps) : parent.Controls.Add(inner)
        inner.Controls.Add(nested) : inner.Controls.Add(missing)
        Dim tips As New ToolTip
        tips.SetToolTip(nested, "old tip")
        ' Call lets the method run on the new Language as a statement.
        Call New Language("en").setTexts(parent, tips)
        Assert.Equal("Maps", maps.Text)
        ' setTexts also gives a control a tooltip from its tag key: maps gets one.
        Assert.Equal("Choose the active map", tips.GetToolTip(maps))
        Assert.Equal("Active map:", nested.Text)
        ' The tooltip already set on nested is cleared to an empty string.
        Assert.Equal("", tips.GetToolTip(nested))
        ' A key that is not found leaves the key itself as the text, replacing "old".
        Assert.Equal("no.such.key", missing.Text)
    End Sub
End Class
