Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Core.Serialization
''' <summary>
'''   Class to enact base binary serialization functionalities
''' </summary>
''' <remarks></remarks>
Public Class BinarySerialization

  ''' <summary>
  '''   Serializes an object into a byte array.
  ''' </summary>
  ''' <typeparam name="T">The type of Object to serialize</typeparam>
  ''' <param name="ObjectToSerialize">The Object to serialize</param>
  Public Shared Function SerializeToBytes(Of T)(ByVal ObjectToSerialize As T) As Byte()

    Dim memStream As New MemoryStream()
    Dim formatter As New BinaryFormatter()
    formatter.Serialize(memStream, ObjectToSerialize)
    Return memStream.ToArray()

  End Function

  ''' <summary>
  '''   Builds an object from serialized bytes.
  ''' </summary>
  ''' <typeparam name="T">The type of Object you want.</typeparam>
  ''' <param name="SerializedBytes">The serialized bytes</param>
  ''' <returns>The object, or Nothing when it is not of the requested type</returns>
  Public Shared Function DeSerializeFromBytes(Of T)(ByVal SerializedBytes() As Byte) As T

    Dim memStream As New MemoryStream(SerializedBytes)
    Dim formatter As New BinaryFormatter()
    Dim obj As Object = formatter.Deserialize(memStream)
    Try
      Return CType(obj, T)
    Catch ex As Exception
      Return Nothing
    End Try

  End Function

End Class
End Namespace
