Imports System.Runtime
Imports System.Text
Imports System.Security.Cryptography

Public Class Hashing

    ''' <summary>
    ''' Encodes the text as UTF-16 little-endian bytes, takes their MD5 digest and returns it as
    ''' Base64, so every result is 24 characters long.
    ''' </summary>
    Public Shared Function HashPassword(ByVal PlainTextPassword As String) As String
        Dim PasswordBytes() As Byte = New UnicodeEncoding().GetBytes(PlainTextPassword)
        Dim MD5Provider As New MD5CryptoServiceProvider
        Dim PasswordHash() As Byte = MD5Provider.ComputeHash(PasswordBytes)
        Return Convert.ToBase64String(PasswordHash)
    End Function

End Class
