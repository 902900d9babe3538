' Shows a coordinate-entry dialog that hands the typed X/Y pair and a chosen SRS code to its owner
' through SearchMade, or raises SearchCancelled. The constructor fills the SRS table, lists its
' names in cbSRS and preselects the entry matching the active map's SRS. Key filtering keeps both
' boxes numeric, and each selection change relabels the axes.
Imports ConfigLoader

Public Class GoToCoords
    Public Event SearchMade(X As Double, Y As Double, SRS As String)
    Public Event SearchCancelled()

    ''' <summary>
    ''' Row i holds the code (column 0) and localized name (column 1) of combo item i, so item order
    ''' and row order must match.
    ''' </summary>
    Private SRSs(2, 1) As String
    Sub New()
        InitializeComponent()

        ' Without loaded config the table stays empty and no items are added.
        If Not Config.IsConfigLoaded Then Exit Sub
        Dim i As Integer

        If cbSRS.Items.Count = 0 Then
            'Tablas utilizadas (Código del SRS y nombre del SRS)
            SRSs(0, 0) = "25830"
            SRSs(0, 1) = Config.Lang.getText4Key("SRS." & SRSs(0, 0))
            SRSs(1, 0) = "23030"
            SRSs(1, 1) = Config.Lang.getText4Key("SRS." & SRSs(1, 0))
            SRSs(2, 0) = "4326"
            SRSs(2, 1) = Config.Lang.getText4Key("SRS." & SRSs(2, 0))

            cbSRS.Items.Add(SRSs(0, 1))
            cbSRS.Items.Add(SRSs(1, 1))
            cbSRS.Items.Add(SRSs(2, 1))
        End If
        cbSRS.SelectedIndex = 0
        For i = 0 To cbSRS.Items.Count - 1
            ' A code may list alternatives split by "~"; a map SRS "EPSG:23030" ends with "23030"
            ' and selects item 1. Exit For leaves only the inner loop, so a later match overrides
            ' an earlier one.
            Dim SRSi As String() = SRSs(i, 0).Split("~")
            For j = 0 To SRSi.GetUpperBound(0)
                If Config.ActMap.SRS.EndsWith(SRSi(j)) Then
                    cbSRS.SelectedIndex = i
                    Exit For
                End If
            Next
        Next
    End Sub

    Private Sub tb_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbX.KeyPress, tbY.KeyPress
        e.KeyChar = limitTextInput(sender, e.KeyChar)
    End Sub

    Private Function limitTextInput(Source As Object, KeyChar As Char) As Char
        If "0123456789".Contains(KeyChar) Or AscW(KeyChar) = Keys.Back Then
            'Si el numero pulsado es un numero o un backspace
            Return KeyChar
        ElseIf KeyChar = "-" Then
            ' A minus is kept only at caret position 0 and when the text has none yet.
            If CType(Source, TextBox).SelectionStart = 0 And Not Source.text.ToString.Contains("-") Then
                Return KeyChar
            Else
                Return Nothing
            End If
        ElseIf KeyChar = "." Or KeyChar = "," Then
            ' A comma is turned into a point, allowing one decimal separator.
            If Not Source.text.ToString.Contains(".") Then
                Return "."c
            Else
                Return Nothing
            End If
        Else
            Return Nothing
        End If
    End Function

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        RaiseEvent SearchMade(PunComa(tbX.Text), PunComa(tbY.Text), SRSs(cbSRS.SelectedIndex, 0))
    End Sub

    Private Sub btCancel_Click(sender As Object, e As EventArgs) Handles btCancel.Click
        RaiseEvent SearchCancelled()
    End Sub

    Private Sub cbSRS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbSRS.SelectedIndexChanged
        ' Items 0 and 1 are metric and get X/Y labels; item 2 gets longitude/latitude.
        If cbSRS.Text = SRSs(0, 1) Or cbSRS.Text = SRSs(1, 1) Then
            'Metros
            lbX.Text = Config.Lang.getText4Key("SearchCoordinates.X")
            lbY.Text = Config.Lang.getText4Key("SearchCoordinates.Y")
        Else
            'Grados
            lbX.Text = Config.Lang.getText4Key("SearchCoordinates.Longitude")
            lbY.Text = Config.Lang.getText4Key("SearchCoordinates.Latitude")
        End If
    End Sub
End Class
