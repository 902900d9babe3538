Imports System.Net.Http
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports System.Xml.XPath

Module GenericFunctions
    ''' <summary>
    ''' The function returns a Double, so each string assigned to PunComa is converted under the
    ''' current culture when the function ends; empty or non-numeric text gives 0.
    ''' </summary>
    Function PunComa(ByVal TexNumero As String) As Double
        If TexNumero = "" Or Not IsNumeric(TexNumero) Then
            PunComa = 0
        Else

            If TexNumero.IndexOf(".") >= 0 Then
                ' In a decimal-comma culture "1.1" reads as 11 and "1,1" as 1.1, so this is true;
                ' there "3.25" becomes "3,25" and then 3.25.
                If CDbl("1.1") > CDbl("1,1") Then
                    PunComa = TexNumero.Replace(".", ",")
                Else
                    PunComa = TexNumero
                End If
            Else
                If CDbl("1.1") > CDbl("1,1") Then
                    PunComa = TexNumero
                Else

                    PunComa = TexNumero.Replace(",", ".")
                End If
            End If
        End If


    End Function
    ''' <summary>
    ''' Reads XML from an address starting with http in any case, or else from a file path; any
    ''' failure shows a message box and returns Nothing, so callers must test the result.
    ''' </summary>
    Public Function LoadXML(ByVal source As String) As XPathDocument
        Try
            If source.StartsWith("HTTP", StringComparison.InvariantCultureIgnoreCase) Then
                Using client As New HttpClient
                    Dim message As New HttpRequestMessage(HttpMethod.Get, source)
                    Dim response = client.SendAsync(message, HttpCompletionOption.ResponseHeadersRead).Result
                    ' Each 301 or 302 answer is followed to its Location header until another
                    ' status comes back.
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
End Module
