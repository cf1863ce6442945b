Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
''' <summary>
''' Converts text to Base64 DES ciphertext and back, with a key taken from the first eight
''' characters of the given key string and the shared IV below.
''' </summary>
Public Class Encryption
    ''' <summary>
    ''' Reassigned by each call before it is used, so its starting value never reaches the cipher.
    ''' </summary>
    Private key() As Byte = {}

    ''' <summary>
    ''' Both methods use this same IV, so a given text and key always encrypt to the same Base64
    ''' string.
    ''' </summary>
    Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}


    Public Function DecryptFromBase64String(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String
        'Is there a string to decrypt?
        If stringToDecrypt = "" Then
            Return ""
        End If
        Dim inputByteArray(stringToDecrypt.Length) As Byte
        Try
            ' DES needs exactly 8 key bytes; a key shorter than eight characters, or one with
            ' multibyte UTF-8 characters, gives another length, and the Catch then returns "".
            key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(stringToDecrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Strips the block padding; a wrong key usually fails here and returns "".
            cs.FlushFinalBlock()
            Dim encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Return encoding.GetString(ms.ToArray())
        Catch ex As Exception
            ' A saved value that cannot be decrypted counts as no saved value.
            Return ""
        End Try
    End Function

    Public Function EncryptToBase64String(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String

        If stringToEncrypt = "" Then
            Return ""
        End If

        Try
            key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            ' For example, five ASCII characters give 5 bytes, which are padded to one 8-byte
            ' block and become 12 Base64 characters.
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(stringToEncrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            ' Nothing is saved rather than a value that could not be decrypted again.
            Return ""
        End Try
    End Function
End Class
