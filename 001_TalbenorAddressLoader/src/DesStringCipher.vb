Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

''' <summary>
''' Class used to encrypt and/or decrypt strings with DES, so that values such as passwords
''' can be stored as base64 text.
''' </summary>
''' <remarks></remarks>
Public Class DesStringCipher
    'DES key (first 8 characters of the key string) and fixed initialisation vector'
    Dim vbKey As Byte() = New Byte(-1) {}
    Dim vbIV As Byte() = New Byte() {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

    ''' <summary>
    ''' Function to perform encryption of a string (strToEncrypt) and encode it as a base64 string.
    ''' Only the first 8 characters of strKey are used as the key. Returns an empty string if
    ''' encryption cannot complete, so nothing is stored that could not be decrypted again.
    ''' </summary>
    ''' <param name="strToEncrypt"></param>
    ''' <param name="strKey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Encrypt(ByVal strToEncrypt As String, ByVal strKey As String) As String
        'Returns Empty String if strToEncrypt blank
        If strToEncrypt = String.Empty Then
            Encrypt = String.Empty
            Exit Function
        End If

        Dim InputByteArray As Byte()

        Try
            'Copy first 8 values in strKey into binary array format
            vbKey = Encoding.UTF8.GetBytes(Left(strKey, 8))
            Dim mCrypt As New DESCryptoServiceProvider
            'convert value to be encrypted to bytes'
            InputByteArray = Encoding.UTF8.GetBytes(strToEncrypt)

            'encrypt and convert to a base64 string'
            Dim objMemStream As New MemoryStream
            Dim objCryptoStream As New CryptoStream(objMemStream, mCrypt.CreateEncryptor(vbKey, vbIV), CryptoStreamMode.Write)
            objCryptoStream.Write(InputByteArray, 0, InputByteArray.Length)
            objCryptoStream.FlushFinalBlock()
            Encrypt = Convert.ToBase64String(objMemStream.ToArray)

        Catch ex As Exception
            Encrypt = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Function to perform decryption of an encrypted string to a normal plain text string
    ''' Uses the same key handling as Encrypt. Returns an empty string if the text cannot be
    ''' decrypted, so a stored value that no longer decrypts is treated as no value.
    ''' </summary>
    ''' <param name="strToDecrypt"></param>
    ''' <param name="strKey3des"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Decrypt(ByVal strToDecrypt As String, ByVal strKey3des As String) As String

        'Returns Empty String if strToDecrypt is blank'
        If strToDecrypt = String.Empty Then
            Decrypt = String.Empty
            Exit Function
        End If

        Dim cryptByteArray As Byte() = New Byte(strToDecrypt.Length) {}

        Try
            vbKey = Encoding.UTF8.GetBytes(Left(strKey3des, 8))
            Dim mCrypt As New DESCryptoServiceProvider

            cryptByteArray = Convert.FromBase64String(strToDecrypt)
            Dim objMemStream As New MemoryStream
            Dim objCryptoStream As New CryptoStream(objMemStream, mCrypt.CreateDecryptor(vbKey, vbIV), CryptoStreamMode.Write)
            objCryptoStream.Write(cryptByteArray, 0, cryptByteArray.Length)
            objCryptoStream.FlushFinalBlock()
            Decrypt = Encoding.UTF8.GetString(objMemStream.ToArray)

        Catch ex As Exception
            Decrypt = String.Empty
        End Try
    End Function
End Class
