Imports System.IO

#Region "EncryptDecrypt"

Public Class Helper

    ' The following variables are the parameters for Rijndael encryption.
    ' The key is 256 bits (32 bytes) and the IV is 128 bits (16 bytes).
    ' Supply the real key and IV values here.
    Private Shared Key() As Byte = New Byte(31) {}
    Private Shared IV() As Byte = New Byte(15) {}

    ' Encrypts stringToEncrypt using Rijndael (AES) and returns the encrypted string.
    ' Note that this function uses a memory stream and does not create a file.
    Public Shared Function EncryptString(ByVal stringToEncrypt As String) As String
        Dim stringOutput As String = ""
        Dim rijndael As System.Security.Cryptography.RijndaelManaged = Nothing
        Dim byteOutput As MemoryStream = Nothing

        Try
            rijndael = New System.Security.Cryptography.RijndaelManaged
            rijndael.Key = Key
            rijndael.IV = IV
            Dim transform As System.Security.Cryptography.ICryptoTransform = rijndael.CreateEncryptor(rijndael.Key, rijndael.IV)
            byteOutput = New MemoryStream()
            Using csEncryptstream As New System.Security.Cryptography.CryptoStream(byteOutput, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                Using swEncryptStream As New StreamWriter(csEncryptstream)
                    swEncryptStream.Write(stringToEncrypt)
                End Using
            End Using
        Catch
        Finally
            If rijndael IsNot Nothing Then
                rijndael.Clear()
            End If
        End Try
        If byteOutput IsNot Nothing Then
            stringOutput = Convert.ToBase64String(byteOutput.ToArray())
        End If
        Return stringOutput
    End Function

    ' Decrypts stringToDecrypt which was encrypted using Rijndael (AES) and returns the string output.
    ' Key and IV must match the values used in the Encrypt routine.
    ' Note that this function uses a memory stream and does not read a file.
    Public Shared Function DecryptString(ByVal stringToDecrypt As String) As String
        Dim rijndael As System.Security.Cryptography.RijndaelManaged = Nothing
        Dim stringOutput As String = ""

        Try
            rijndael = New System.Security.Cryptography.RijndaelManaged
            rijndael.Key = Key
            rijndael.IV = IV
            Dim transform As System.Security.Cryptography.ICryptoTransform = rijndael.CreateDecryptor(rijndael.Key, rijndael.IV)
            Using streamInput As New MemoryStream(Convert.FromBase64String(stringToDecrypt))
                Using csDecryptStream As New System.Security.Cryptography.CryptoStream(streamInput, transform, System.Security.Cryptography.CryptoStreamMode.Read)
                    Using srDecryptStream As New StreamReader(csDecryptStream)
                        stringOutput = srDecryptStream.ReadToEnd()
                    End Using
                End Using
            End Using
        Catch
        Finally
            If rijndael IsNot Nothing Then
                rijndael.Clear()
            End If
        End Try
        Return stringOutput
    End Function

End Class
#End Region
