Imports System.Net.Http
Imports System.Xml.XPath

Module GenericFunctions
    ''' <summary>
    ''' Reads text written with either "." or "," as the decimal mark under the current culture; the
    ''' string assigned to PunComa becomes the Double result, and empty or non-numeric text gives 0.
    ''' </summary>
    Function PunComa(ByVal TexNumero As String) As Double
        If TexNumero = "" Or Not IsNumeric(TexNumero) Then
            PunComa = 0
        Else

            If TexNumero.IndexOf(".") >= 0 Then
                If CDbl("1.1") > CDbl("1,1") Then
                    PunComa = TexNumero.Replace(".", ",")
                Else
                    PunComa = TexNumero
                End If
            Else
                ' True only in a decimal-comma culture, where "1.1" reads as 11; elsewhere "2,5"
                ' is rewritten as "2.5" and read as 2.5.
                If CDbl("1.1") > CDbl("1,1") Then
                    PunComa = TexNumero
                Else

                    PunComa = TexNumero.Replace(",", ".")
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Any failure in the download, a redirect or the parse shows an "ERROR" box and returns
    ''' Nothing, so each caller must test for Nothing.
    ''' </summary>
    Public Function LoadXML(ByVal source As String) As XPathDocument
        Try
            If source.StartsWith("HTTP", StringComparison.InvariantCultureIgnoreCase) Then
                Using client As New HttpClient
                    Dim message As New HttpRequestMessage(HttpMethod.Get, source)
                    Dim response = client.SendAsync(message, HttpCompletionOption.ResponseHeadersRead).Result
                    ' Redirects 301 and 302 are followed by hand, one request per hop; later hops
                    ' are read in full instead of from the headers onward.
                    While response.StatusCode = Net.HttpStatusCode.Moved Or response.StatusCode = Net.HttpStatusCode.Found
                        Dim url As String = response.Headers.Location.ToString()
                        message = New HttpRequestMessage(HttpMethod.Get, url)
                        response = client.SendAsync(message).Result
                    End While
                    Using streamResp = response.Content.ReadAsStreamAsync().Result
                        Return New XPathDocument(streamResp)
                    End Using
                End Using
            Else
                Return New XPathDocument(source)
            End If

        Catch ex As Exception
            MsgBox("ERROR")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The folder of this dll, without a trailing separator.
    ''' </summary>
    Public Function getMyPath() As String
        ' Unlike Config.getMyPath, no separator is added, so a file name must be joined with one.
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
    End Function
    ''' <summary>
    ''' The text of the file, or "" when it can't be read.
    ''' </summary>
    Public Function GetFileContents(ByVal FullPath As String) As String
        Try
            Return IO.File.ReadAllText(FullPath)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String) As Boolean
        Try
            ' Overwrites any existing file; a failure comes back as False, not as an exception.
            IO.File.WriteAllText(FullPath, strData)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' An image from an http(s) address or a file.
    ''' </summary>
    Public Function LoadBitmap(ByVal source As String) As Bitmap
        If source.StartsWith("HTTP", StringComparison.InvariantCultureIgnoreCase) Then
            Using client As New Net.WebClient
                ' The memory stream is left open because a Bitmap reads from its source stream for
                ' as long as it lives.
                Return New Bitmap(New IO.MemoryStream(client.DownloadData(source)))
            End Using
        End If
        ' A Bitmap made from a file keeps that file open until the Bitmap is disposed.
        Return New Bitmap(source)
    End Function
    Public Function LoadBitmapImage(ByVal source As String) As System.Windows.Media.Imaging.BitmapImage
        ' The source must be an absolute URI or file path; a relative path makes the Uri
        ' constructor throw.
        Return New System.Windows.Media.Imaging.BitmapImage(New Uri(source))
    End Function
    ''' <summary>
    ''' Opens a document or web address with the system's opener: the shell on Windows, xdg-open
    ''' elsewhere (Mono's shell execute doesn't hand addresses to it).
    ''' </summary>
    Public Function OpenerStartInfo(ByVal Address As String) As ProcessStartInfo
        ' Quotes keep the address as one argument to xdg-open even if it contains spaces; the
        ' start info is only built here, not started.
        If Environment.OSVersion.Platform = PlatformID.Unix Then Return New ProcessStartInfo("xdg-open", """" & Address & """")
        Return New ProcessStartInfo(Address, "") With {.UseShellExecute = True}
    End Function
End Module
