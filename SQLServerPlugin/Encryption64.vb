Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


''' <summary>
''' Encrypts and decrypts strings with DES, using the first eight characters of a caller-supplied
''' key string and a fixed 8-byte IV, and passes ciphertext as Base64 text. Each method sets the
''' shared key field before use, so Decrypt reverses Encrypt only when given the same key string.
''' </summary>
Public Class Encryption64

    Private key() As Byte = {}
    Private IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

    Public Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String
        Dim inputByteArray(stringToDecrypt.Length) As Byte
        Try
            ' DES takes exactly eight key bytes, so these characters must encode to eight UTF-8
            ' bytes; shorter or multibyte keys make creating the transform throw.
            key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(stringToDecrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Dim enc As Encoding = Encoding.UTF8
            Return enc.GetString(ms.ToArray())
        Catch e As Exception
            Throw
        End Try
    End Function

    Public Function Encrypt(ByVal stringToEncrypt As String, ByVal sEncryptionKey As String) As String
        Try
            key = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte
            inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Flushing pads the last block to a multiple of eight bytes, so for example 5 bytes of
            ' text become 8 bytes of ciphertext and 12 Base64 characters.
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch e As Exception
            Throw
        End Try
    End Function

End Class
