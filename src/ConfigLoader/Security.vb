Imports System.Security
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts and decrypts the proxy password kept in config.xml: Config.Save stores psEncrypt's
''' Base64 text, and Config.LoadConfig reads it back through psDecrypt.
''' </summary>
Public Class Security
    Private Shared lbtVector() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private Shared lscryptoKey As String = "ENCRYPTION_KEY_PLACEHOLDER"

    Public Shared Function psDecrypt(ByVal sCryptedVal As String) As String
        ' Empty input gives empty output in both directions, so an unset password round-trips
        ' without touching the cipher.
        If (sCryptedVal = "") Then
            Return ""
        End If
        Dim lbtString() As Byte
        Dim des As New TripleDESCryptoServiceProvider()
        Dim md5 As New MD5CryptoServiceProvider()

        Try
            lbtString = Convert.FromBase64String(sCryptedVal)

            ' The TripleDES key is the 16-byte MD5 hash of the key string's ASCII bytes; psEncrypt
            ' derives it the same way, which is what lets the two methods invert each other.
            des.Key = md5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(lscryptoKey))
            des.IV = lbtVector
            Dim mycryptoServiceProvider As ICryptoTransform = des.CreateDecryptor()
            ' Text not produced by psEncrypt fails here or in the Base64 step, and the exception
            ' is passed on to the caller.
            Dim lbDecryptedData() As Byte = mycryptoServiceProvider.TransformFinalBlock(lbtString, 0, lbtString.Length)
            Return ASCIIEncoding.ASCII.GetString(lbDecryptedData)

        Catch ex As Exception
            Throw ex
        Finally
            des.Clear()
            md5.Clear()
            des = Nothing
            md5 = Nothing
        End Try
    End Function
    Public Shared Function psEncrypt(ByVal sInputVal As String) As String
        If (sInputVal = "") Then
            Return ""
        End If
        Dim des As New TripleDESCryptoServiceProvider()
        Dim md5 As New MD5CryptoServiceProvider()
        Try
            ' Convert the input password string to a byte array.
            Dim byteInput As Byte() = Encoding.ASCII.GetBytes(sInputVal)

            des.Key = md5.ComputeHash(ASCIIEncoding.ASCII.GetBytes(lscryptoKey))
            des.IV = lbtVector
            Dim mycryptoServiceProvider As ICryptoTransform = des.CreateEncryptor()
            Dim lbCryptedData() As Byte = mycryptoServiceProvider.TransformFinalBlock(byteInput, 0, byteInput.Length)
            ' Base64 turns the cipher bytes into text that can be stored as an element's text in
            ' the XML file.
            sInputVal = Convert.ToBase64String(lbCryptedData)
            Return sInputVal
        Catch ex As CryptographicException
            Throw ex
        Catch ex As FormatException
            Throw ex
        Catch ex As Exception
            Throw ex
        Finally

            des.Clear()
            md5.Clear()
            des = Nothing
            md5 = Nothing
        End Try
    End Function
End Class
