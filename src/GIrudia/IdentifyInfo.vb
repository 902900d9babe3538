''' <summary>
''' Holds an ID, string-keyed names, URL, layers and an icon, and turns the System.Drawing icon into
''' a WPF BitmapImage by saving it as PNG in memory.
''' </summary>
Friend Class IdentifyInfo
    Friend ID As String
    Friend IdentNames As New Dictionary(Of String, String)(3)
    Friend URL As String
    Friend Layers As String
    Friend IconURL As String
    Friend IconBitmap As Bitmap

    ''' <summary>
    ''' IconBitmap must be set before calling, or the Save call throws.
    ''' </summary>
    Friend Function IconBitmapImage() As Windows.Media.Imaging.BitmapImage
        Dim stream As New IO.MemoryStream()
        Dim bitmapImage As New Windows.Media.Imaging.BitmapImage()
        IconBitmap.Save(stream, System.Drawing.Imaging.ImageFormat.Png)
        ' Save leaves the stream at its end, so rewind it or the decoder reads nothing.
        stream.Position = 0
        bitmapImage.BeginInit()
        bitmapImage.StreamSource = stream
        bitmapImage.EndInit()
        Return bitmapImage
    End Function

End Class
