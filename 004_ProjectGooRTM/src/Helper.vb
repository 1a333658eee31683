Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Encryption and decryption functions.
''' </summary>
Public Class Helper

#Region "Encryption and Decryption Functions"

    ' Placeholder key material: supply the application's 256-bit key and 128-bit IV.
    Private Shared Key() As Byte = New Byte(31) {}
    ''' <summary>
    ''' Key and IV are shared by both functions, so a string decrypts only with the same values it
    ''' was encrypted with. The 16-byte IV matches Rijndael's default 128-bit block, and the 32-byte
    ''' Key selects a 256-bit key.
    ''' </summary>
    Private Shared IV() As Byte = New Byte(15) {}

    ''' <summary>
    ''' Writes the text as UTF-8 through a CBC/PKCS7 CryptoStream, using RijndaelManaged defaults,
    ''' into memory and returns the bytes as Base64. Exceptions inside the Try are swallowed, so
    ''' failures surface only as an empty or short result.
    ''' </summary>
    Public Shared Function EncryptString(ByVal stringToEncrypt As String) As String
        Dim returnValue As String = ""
        Dim rijndael As RijndaelManaged = Nothing
        Dim encryptMemoryStream As MemoryStream = Nothing
        Try
            rijndael = New RijndaelManaged()
            rijndael.Key = Key
            rijndael.IV = IV

            Dim rijndaelEncryptor As ICryptoTransform
            rijndaelEncryptor = rijndael.CreateEncryptor(rijndael.Key, rijndael.IV)
            encryptMemoryStream = New MemoryStream()

            ' Disposing the CryptoStream writes the final padded block and closes the
            ' MemoryStream. ToArray still works on a closed MemoryStream, which is why the Base64
            ' conversion happens afterwards.
            Using CryptoStream As New CryptoStream(encryptMemoryStream, rijndaelEncryptor, CryptoStreamMode.Write)
                Using StreamWriter As New StreamWriter(CryptoStream)
                    StreamWriter.Write(stringToEncrypt)
                End Using
            End Using
        Catch
        Finally
            If Not rijndael Is Nothing Then
                ' Clear releases the key material held by this instance, whether or not encryption
                ' succeeded.
                rijndael.Clear()
            End If
        End Try
        If Not encryptMemoryStream Is Nothing Then
            returnValue = Convert.ToBase64String(encryptMemoryStream.ToArray())
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Reverses EncryptString by Base64-decoding, decrypting and reading the text back. Invalid
    ''' Base64, different key material or bad padding throw inside the Try, the exception is
    ''' swallowed, and the function returns an empty string.
    ''' </summary>
    Public Shared Function DecryptString(ByVal stringToDecrypt As String) As String
        Dim rijndael As RijndaelManaged = Nothing
        Dim returnValue As String = ""
        Try
            rijndael = New RijndaelManaged()
            rijndael.Key = Key
            rijndael.IV = IV

            Dim rijndaelDecryptor As ICryptoTransform
            rijndaelDecryptor = rijndael.CreateDecryptor(rijndael.Key, rijndael.IV)

            Using encryptMemoryStream As New MemoryStream(Convert.FromBase64String(stringToDecrypt))
                Using CryptoStream As New CryptoStream(encryptMemoryStream, rijndaelDecryptor, CryptoStreamMode.Read)
                    Using StreamReader As New StreamReader(CryptoStream)
                        returnValue = StreamReader.ReadToEnd()
                    End Using
                End Using
            End Using
        Catch
        Finally
            If Not rijndael Is Nothing Then
                rijndael.Clear()
            End If
        End Try

        Return returnValue
    End Function

#End Region

End Class
