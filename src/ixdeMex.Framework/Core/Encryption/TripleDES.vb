Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Core.Encryption
   Public Class TripleDES

      Public Shared ReadOnly Property STKEY() As Byte()
         Get
            Return New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20, 21, 22, 23, 24}
         End Get
      End Property

      Public Shared ReadOnly Property STIV() As Byte()
         Get
            Return New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
         End Get
      End Property

      Public Shared Function Encrypt(ByVal PlainText As String) As String
         If PlainText = "" Then
            Return ""
         Else
            Return BitConverter.ToString(Encrypt(Encoding.UTF8.GetBytes(PlainText), STKEY, STIV))
         End If
      End Function

      Public Shared Function Encrypt(ByVal PlainBytes As Byte()) As String
         Return BitConverter.ToString(Encrypt(PlainBytes, STKEY, STIV))
      End Function

      Public Shared Function Decrypt(ByVal InputHexString As String) As String
         If InputHexString = "" Then
            Return ""
         Else
            Dim elements = Split(InputHexString, "-")
            Dim bytes(elements.Length - 1) As Byte

            For i = 0 To elements.Length - 1
               bytes(i) = CByte("&H" & elements(i))
            Next

            Return Encoding.UTF8.GetString(Decrypt(bytes, STKEY, STIV))
         End If
      End Function

      Public Shared Function DecryptBytes(ByVal inputHexString As String) As Byte()
         If inputHexString = "" Then
            Return Nothing
         Else
            Dim elements = Split(inputHexString, "-")
            Dim bytes(elements.Length - 1) As Byte

            For i = 0 To elements.Length - 1
               bytes(i) = CByte("&H" & elements(i))
            Next

            Return Decrypt(bytes, STKEY, STIV)
         End If
      End Function

      Public Shared Function Encrypt(ByVal PlainText As String, ByVal Key As Byte(), ByVal IV As Byte()) As String
         Return BitConverter.ToString(Encrypt(Encoding.UTF8.GetBytes(PlainText), Key, IV))
      End Function

      Public Shared Function Encrypt(ByVal InputBytes As Byte(), ByVal Key As Byte(), ByVal IV As Byte()) As Byte()
         Dim encryptedBytes() As Byte
         ' Create a crypto-transform object for encrypting.
         Dim tripleDESEncrypt As ICryptoTransform = (New TripleDESCryptoServiceProvider).CreateEncryptor(Key, IV)
         ' We need an output stream.
         Dim output As New MemoryStream()
         ' This will do the encrypting while it writes to the output stream.
         Dim cryptostream As New CryptoStream(output, tripleDESEncrypt, CryptoStreamMode.Write)
         ' Write the encrypted data to the output stream.
         cryptostream.Write(InputBytes, 0, InputBytes.Length)
         ' Signal the processing is complete
         cryptostream.FlushFinalBlock()
         ' Reset the output stream for reading.
         output.Position = 0
         ReDim encryptedBytes(CType(output.Length - 1, Integer))
         ' Read the data from the output stream into the bytes array.
         output.Read(encryptedBytes, 0, CInt(output.Length))
         cryptostream.Close()
         Return encryptedBytes

      End Function

      Public Shared Function Decrypt(ByVal InputHexString As String, ByVal Key As Byte(), ByVal IV As Byte()) As String

         Dim elements = Split(InputHexString, "-")
         Dim bytes(elements.Length - 1) As Byte

         For i = 0 To elements.Length - 1
            bytes(i) = CByte("&H" & elements(i))
         Next

         Return Encoding.UTF8.GetString(Decrypt(bytes, Key, IV))

      End Function

      Public Shared Function Decrypt(ByVal InputBytes() As Byte, ByVal Key As Byte(), ByVal IV As Byte()) As Byte()

         Using provider As New TripleDESCryptoServiceProvider
            ' Create a crypto-transform object for decrypting.
            Using tripleDESDecrypt As ICryptoTransform = provider.CreateDecryptor(Key, IV)
               ' We need an output stream.
               Using output As New System.IO.MemoryStream
                  ' This will do the decrypting while it writes to the output stream.
                  Using cryptostream As New CryptoStream(output, tripleDESDecrypt, CryptoStreamMode.Write)
                     ' Write the encrypted data to the output stream.
                     cryptostream.Write(InputBytes, 0, InputBytes.Length)
                     ' Signal the processing is complete
                     cryptostream.FlushFinalBlock()
                     ' Reset the output stream for reading.
                     output.Position = 0
                     Dim bytes As Byte()
                     ReDim bytes(CInt(output.Length) - 1)
                     ' Read the data from the output stream into the bytes array.
                     output.Read(bytes, 0, CInt(output.Length))
                     cryptostream.Close()
                     Return bytes
                  End Using
               End Using
            End Using
         End Using
      End Function

   End Class
End Namespace
