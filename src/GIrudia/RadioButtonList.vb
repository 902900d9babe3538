''' <summary>
''' A single-choice list: a ListBox (data binding, selection and its events as they are) whose
''' items are drawn as radio buttons, the selected one checked.
''' </summary>
Public Class RadioButtonList
    Inherits ListBox

    Public Sub New()
        DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        e.DrawBackground()
        If e.Index < 0 Then Exit Sub
        Dim State As VisualStyles.RadioButtonState = VisualStyles.RadioButtonState.UncheckedNormal
        If e.Index = SelectedIndex Then State = VisualStyles.RadioButtonState.CheckedNormal
        Dim Glyph As Size = RadioButtonRenderer.GetGlyphSize(e.Graphics, State)
        RadioButtonRenderer.DrawRadioButton(e.Graphics, New Point(e.Bounds.X + 1, e.Bounds.Y + (e.Bounds.Height - Glyph.Height) \ 2), State)
        TextRenderer.DrawText(e.Graphics, GetItemText(Items(e.Index)), Font, New Point(e.Bounds.X + Glyph.Width + 4, e.Bounds.Y), e.ForeColor)
    End Sub
End Class
