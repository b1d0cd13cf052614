Imports System
Public Class Checksum
      ''' <summary>
      ''' Computes a bytewise reflected CRC-32 that starts from zero and applies no final inversion.
      ''' A null buffer throws on Length.
      ''' </summary>
      Public Shared Function CalculateBlockCRC32(ByVal InputBuffer As Byte()) As Byte()
          Dim ulCRC As UInt32 = 0
          For i As Integer = 0 To InputBuffer.Length - 1
              ' Mixes the CRC's low byte with the input byte, then XORs its eight-bit remainder
              ' into the CRC shifted right one byte.
              Dim a As UInt32 = CUInt(ulCRC >> 8) And &HFFFFFF
              Dim b As UInt32 = Checksum.CRC32Value(CUInt((ulCRC Xor InputBuffer(i)) And &HFF))
              ulCRC = a Xor b
          Next

          ' Returns the 32-bit result as four bytes in the platform's byte order.
          Return BitConverter.GetBytes(ulCRC)
      End Function

      ''' <summary>
      ''' Runs eight shift steps and XORs in the polynomial whenever the bit shifted out is set.
      ''' </summary>
      Private Shared Function CRC32Value(ByVal ulCRC As UInt32) As UInt32
          Dim iBit As Integer = 8
          Do While iBit >= 1
              If (ulCRC And 1) <> 0 Then
                  ulCRC = (ulCRC >> 1) Xor &HEDB88320UI
              Else
                  ulCRC = ulCRC >> 1
              End If
              iBit -= 1
          Loop
          Return ulCRC
      End Function
  End Class
