' Provides two shared helpers. One reads decimal text written with either a dot or a comma. The
' other loads XML from web or file locations and keeps each document in a module-wide cache keyed
' by the exact location string, so later requests for that location reuse the first document.
Imports System.IO
Imports System.Net
Imports System.Xml

Module GenericFunctions
    Private dicXMLs As New Dictionary(Of String, XmlDocument)

#Region "Punt-Coma"
    Public Function PunComa(ByVal TexNumero As String) As Double
        ' Empty or non-numeric text yields 0 rather than an error.
        If TexNumero = "" Or IsNumeric(TexNumero) = False Then
            Return 0
        End If

        If TexNumero.IndexOf(".") >= 0 Then
            ' The test is true when the current culture uses a comma as decimal mark, because
            ' "1.1" then reads as eleven; in that case the dot is swapped for a comma, so "2.5"
            ' still becomes 2.5.
            If CDbl("1.1") > CDbl("1,1") Then
                Return TexNumero.Replace(".", ",")
            Else
                Return CDbl(TexNumero)
            End If
        Else
            If CDbl("1.1") > CDbl("1,1") Then
                Return TexNumero
            Else
                Return CDbl(TexNumero.Replace(",", "."))
            End If
        End If
    End Function
#End Region

#Region "Internet"
    Public Function GetDataFromUrl(ByVal url As String) As Xml.XmlDocument
        If dicXMLs.ContainsKey(url) = True Then
            Return dicXMLs(url)
        Else
            Try
                Dim xmlDoc As New Xml.XmlDocument
                ' With no resolver set, external entities and DTDs are not fetched while loading.
                xmlDoc.XmlResolver = Nothing

                If url.StartsWith("http", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim xmlreq As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(url)
                    xmlreq.Timeout = 60000
                    Using xmlresp = xmlreq.GetResponse()
                        Dim xmlhttpResp As System.Net.HttpWebResponse = TryCast(xmlresp, System.Net.HttpWebResponse)
                        ' A response whose content type lacks "/xml" is not parsed, but the empty
                        ' document is still cached and returned.
                        If xmlhttpResp.ContentType.Contains("/xml") = True Then
                            Using s = xmlhttpResp.GetResponseStream
                                Dim reader As New XmlTextReader(s)
                                reader.XmlResolver = Nothing
                                xmlDoc.Load(reader)
                            End Using
                        End If
                    End Using
                Else
                    xmlDoc.Load(url)
                End If
                dicXMLs.Item(url) = xmlDoc
                Return xmlDoc
            Catch ex As Exception
                Throw ex
            End Try
        End If
    End Function
#End Region
End Module
