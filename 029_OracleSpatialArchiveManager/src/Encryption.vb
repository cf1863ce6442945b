Imports System
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Public Class Encryption

    ''' <summary>
    ''' Holds the key bytes of the most recent call; each public method overwrites it before
    ''' building its cipher, so the two methods share this field.
    ''' </summary>
    Dim key() As Byte = {}
    ''' <summary>
    ''' Both methods use this same IV, so a string decrypts correctly only with the same key string
    ''' used to encrypt it.
    ''' </summary>
    Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, _
                            &HCD, &HEF}

    Public Function DecryptFromBase64String(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String
        Dim inputByteArray(stringToDecrypt.Length) As Byte
        ' DES needs exactly 8 key bytes, so a key string shorter than 8 characters, or one whose
        ' first 8 characters encode to more than 8 UTF-8 bytes, makes CreateDecryptor throw.
        key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
        Dim des As New DESCryptoServiceProvider()
        inputByteArray = Convert.FromBase64String(stringToDecrypt)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        ' Without FlushFinalBlock the last padded block would never be processed, and ms would
        ' lack the final plaintext bytes.
        cs.FlushFinalBlock()
        Return System.Text.Encoding.UTF8.GetString(ms.ToArray)
    End Function
    ' Encrypt a string and return it as base64
    Public Function EncryptToBase64String(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String
        key = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
        Dim des As New DESCryptoServiceProvider()
        Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(stringToEncrypt)
        Dim ms As New System.IO.MemoryStream()
        Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
        cs.Write(inputByteArray, 0, inputByteArray.Length)
        cs.FlushFinalBlock()
        ' The ciphertext is binary, so it is returned as Base64, which DecryptFromBase64String
        ' expects as its input.
        Return Convert.ToBase64String(ms.ToArray)
    End Function

End Class
