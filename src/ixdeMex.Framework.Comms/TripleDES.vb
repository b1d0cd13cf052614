Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Public Class TripleDES
    ''' <summary>
    ''' Each read builds a new 24-byte array, the three-key Triple DES key length, so a caller that
    ''' alters the returned array does not change the key later calls use.
    ''' </summary>
    Public Shared ReadOnly Property STKEY() As Byte()
        Get
            Return {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
        End Get
    End Property

    Public Shared ReadOnly Property STIV() As Byte()
        Get
            ' Eight bytes, one Triple DES block; like the key, a new array is returned on each
            ' read.
            Return {1, 2, 3, 4, 5, 6, 7, 8}
        End Get
    End Property

    Public Shared Function Encrypt(ByVal PlainText As String) As String
        ' A Nothing string also compares equal to "" in VB, so both return "" without reaching the
        ' cipher.
        If PlainText = "" Then Return ""
        ' BitConverter.ToString writes each byte as two uppercase hex digits joined by hyphens,
        ' e.g. 0A-FF-3C, the form Decrypt(String) splits apart again.
        Return BitConverter.ToString(TripleDES.Encrypt(System.Text.Encoding.UTF8.GetBytes(PlainText), STKEY, STIV))
    End Function

    Public Shared Function Encrypt(ByVal PlainBytes() As Byte) As String
        Return BitConverter.ToString(TripleDES.Encrypt(PlainBytes, STKEY, STIV))
    End Function

    ''' <summary>
    ''' The provider keeps its defaults, CBC with PKCS7 padding, so the output is a whole number of
    ''' 8-byte blocks: 5 input bytes give 8, and 8 give 16 because a full padding block is added.
    ''' </summary>
    Public Shared Function Encrypt(ByVal InputBytes() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()

        Dim DESDecrypter As TripleDESCryptoServiceProvider
        Dim DESEncrypt As ICryptoTransform
        Dim FS As MemoryStream
        Dim CS As CryptoStream
        Dim Output() As Byte

        DESDecrypter = New TripleDESCryptoServiceProvider

        DESEncrypt = DESDecrypter.CreateEncryptor(Key, IV)

        FS = New MemoryStream

        CS = New CryptoStream(FS, DESEncrypt, CryptoStreamMode.Write)
        CS.Write(InputBytes, 0, InputBytes.Length)

        'Flush the data through the crypto stream into the memory stream
        CS.FlushFinalBlock()

        'Get the encrypted data from the memory stream
        FS.Position = 0

        ' The MemoryStream is read before CS.Close, because closing the CryptoStream also closes
        ' the stream it wraps.
        ReDim Output(FS.Length - 1)
        FS.Read(Output, 0, CInt(FS.Length))

        'Close the streams
        CS.Close()

        Return Output

    End Function


    ''' <summary>
    ''' Key and IV must match those used to encrypt; a wrong key or damaged input typically throws a
    ''' CryptographicException at FlushFinalBlock, after the Finally has run.
    ''' </summary>
    Public Shared Function Decrypt(ByVal InputBytes() As Byte, ByVal Key() As Byte, ByVal IV() As Byte) As Byte()

        Dim DESDecrypter As TripleDESCryptoServiceProvider
        Dim DESDecrypt As ICryptoTransform
        Dim FS As MemoryStream
        Dim CS As CryptoStream
        Dim Output() As Byte

        DESDecrypter = New TripleDESCryptoServiceProvider

        DESDecrypt = DESDecrypter.CreateDecryptor(Key, IV)

        FS = New MemoryStream

        CS = New CryptoStream(FS, DESDecrypt, CryptoStreamMode.Write)
        Try
            CS.Write(InputBytes, 0, InputBytes.Length)

            'Flush the data through the crypto stream into the memory stream
            CS.FlushFinalBlock()

            'Get the decrypted data from the memory stream
            FS.Position = 0

            ReDim Output(FS.Length - 1)
            FS.Read(Output, 0, CInt(FS.Length))
        Finally
            'Close the streams; after a failed final block Close throws again, so the rest is disposed in its own Finally
            Try
                CS.Close()
            Finally
                DESDecrypt.Dispose()
                DESDecrypter.Dispose()
            End Try
        End Try

        Return Output

    End Function

    Public Shared Function Decrypt(ByVal InputHexString As String) As String
        If InputHexString = "" Then Return ""
        Dim HexValues As String()
        Dim Output As Byte()

        Dim i As Integer = 0

        HexValues = InputHexString.Split("-"c)

        ReDim Output(HexValues.Length - 1)

        For i = 0 To HexValues.Length - 1
            ' Each hyphen-separated piece is read as a VB hex literal, e.g. "3C" becomes &H3C =
            ' 60; a piece that is not hex, or is above FF, makes the conversion throw.
            Output(i) = CType("&H" + HexValues(i), Byte)

        Next

        ' UTF-8 decoding matches the UTF8.GetBytes used by Encrypt(String).
        Return System.Text.Encoding.UTF8.GetString(TripleDES.Decrypt(Output, STKEY, STIV))

    End Function

    Public Shared Function DecryptBytes(ByVal inputHexString As String) As Byte()
        ' Unlike Decrypt(String), empty input returns Nothing rather than an empty array, so
        ' callers must check for it.
        If inputHexString = "" Then Return Nothing
        Dim HexValues As String()
        Dim Output As Byte()

        Dim i As Integer = 0

        HexValues = inputHexString.Split("-"c)

        ReDim Output(HexValues.Length - 1)

        For i = 0 To HexValues.Length - 1
            Output(i) = CType("&H" + HexValues(i), Byte)

        Next

        Return TripleDES.Decrypt(Output, STKEY, STIV)

    End Function

End Class
