Imports System.Runtime.CompilerServices

Namespace Extensions
''' <summary>
'''   Extension Module for Binary comparison extensions.
''' </summary>
''' <remarks></remarks>
Public Module Binary

  ''' <summary>
  '''   Turns a Single into a byte array
  ''' </summary>
  ''' <param name="inputVal">Single value to convert into bytes</param>
  ''' <remarks></remarks>
  <Extension()>
  Public Function ToBytes(ByVal inputVal As Single) As Byte()
    Return BitConverter.GetBytes(inputVal)
  End Function

  ''' <summary>
  '''   Turns a Double into a byte array
  ''' </summary>
  ''' <param name="inputVal">Double value to convert into bytes</param>
  ''' <remarks></remarks>
  <Extension()>
  Public Function ToBytes(ByVal inputVal As Double) As Byte()
    Return BitConverter.GetBytes(inputVal)
  End Function

  ''' <summary>
  '''   Turns a BitArray into a byte array
  ''' </summary>
  ''' <param name="inputIndex">Bit Array value to convert into bytes</param>
  ''' <remarks></remarks>
  <Extension()>
  Public Function ToBytes(ByVal inputIndex As System.Collections.BitArray) As Byte()
    Dim sentCount As Integer = 0
    Dim processingByte As Byte
    Dim byteList As New List(Of Byte)
    For n As Integer = 0 To inputIndex.Count - 1
      sentCount += 1
      processingByte >>= 1
      processingByte += CByte(If(inputIndex.Item(n), 128, 0))
      If sentCount >= 8 Then
        byteList.Add(processingByte)
        processingByte = CByte(0)
        If n <> inputIndex.Count - 1 Then
          sentCount = 0
        End If
      End If
    Next
    If sentCount < 8 Then
      Do Until sentCount >= 8
        sentCount += 1
        processingByte >>= 1
      Loop
      byteList.Add(processingByte)
    End If
    Return byteList.ToArray
  End Function

End Module

''' <summary>
'''   Extension Module for DateTime extensions.
''' </summary>
''' <remarks></remarks>
Public Module DateExtensions

  ''' <summary>
  '''   Can be used to find items in containers by date character subsets that
  '''   have the same date.
  ''' </summary>
  ''' <param name="val1">DateTime1 to compare</param>
  ''' <param name="val2">DateTime2 to compare</param>
  ''' <returns>Bool</returns>
  ''' <remarks></remarks>
  <Extension()>
  Public Function RoundedDateEquals(ByVal val1 As DateTime, ByVal val2 As DateTime) As Boolean
    If val1.Year <> val2.Year Then Return False
    If val1.Month <> val2.Month Then Return False
    If val1.Day <> val2.Day Then Return False
    If val1.Hour <> val2.Hour Then Return False
    If val1.Minute <> val2.Minute Then Return False
    If val1.Second <> val2.Second Then Return False
    Return True
  End Function

End Module

''' <summary>
'''   Extension Module for Conversion extensions.
''' </summary>
''' <remarks></remarks>
Public Module Conversion

  ''' <summary>
  ''' Converts the value to a single.
  ''' </summary>
  ''' <param name="inputVal">The input val.</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <Extension()>
  Public Function ToSingle(ByVal inputVal As Double) As Single
    Return CSng(inputVal)
  End Function


End Module
End Namespace
