Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Text

Namespace Core.Serialization
''' <summary>
'''   Class to enact base XML serialization functionalities
''' </summary>
''' <remarks></remarks>
Public Class XMLSerialization

  ''' <summary>
  '''   Loads an object from a "Fully qualified path" XML file
  ''' </summary>
  ''' <typeparam name="T">The object type you want</typeparam>
  ''' <param name="FileNameToOpen">The file name to open.</param>
  ''' <returns>Desired object type</returns>
  Public Shared Function LoadFromXML(Of T)(ByVal FileNameToOpen As String) As T

    Dim serializer As New XmlSerializer(GetType(T))
    Dim ObjectReturned As T
    Dim reader As TextReader = New StreamReader(FileNameToOpen)
    Try
      ObjectReturned = CType(serializer.Deserialize(reader), T)
    Finally
      reader.Close()
      reader.Dispose()
    End Try
    Return ObjectReturned

  End Function

  ''' <summary>
  '''   Saves XML to a file.
  ''' </summary>
  ''' <typeparam name="ObjectType">The Type of Object To save</typeparam>
  ''' <param name="ObjectToSave">The Object to Save</param>
  ''' <param name="FileNameToSave">The file name to save. (Fully Qualified path)</param>
  ''' <remarks></remarks>
  Public Shared Sub SaveToXML(Of ObjectType)(ByVal ObjectToSave As ObjectType, ByVal FileNameToSave As String)

    Dim srArray() As String = Split(FileNameToSave, "\")
    Dim strDir As String = ""
    For cnter As Integer = 0 To srArray.Length - 2
      strDir = strDir & srArray(cnter) & "\"
    Next

    If strDir <> "" AndAlso Not Directory.Exists(strDir) Then
      MkDir(strDir)
    End If

    Dim serializer As New XmlSerializer(GetType(ObjectType))
    Dim writer As TextWriter = New StreamWriter(FileNameToSave)
    Try
      serializer.Serialize(writer, ObjectToSave)
    Finally
      writer.Close()
      writer.Dispose()
    End Try

  End Sub

  ''' <summary>
  '''   Gets a UTF-8 encoding of an object from XML.
  ''' </summary>
  ''' <typeparam name="ObjectType">The type of Object to turn into XML</typeparam>
  ''' <param name="ObjectToSerialize">The Object to serialize</param>
  Public Shared Function GetXMLBytes(Of ObjectType)(ByVal ObjectToSerialize As ObjectType) As Byte()

    Dim StringToEncode As String = GetXMLString(Of ObjectType)(ObjectToSerialize)
    Return Encoding.UTF8.GetBytes(StringToEncode)

  End Function

  ''' <summary>
  '''   Gets an String of an object from XML.
  ''' </summary>
  ''' <typeparam name="ObjectType">The type of Object to turn into XML</typeparam>
  ''' <param name="ObjectToSerialize">The Object to serialize</param>
  Public Shared Function GetXMLString(Of ObjectType)(ByVal ObjectToSerialize As ObjectType) As String

    Dim serializer As New XmlSerializer(GetType(ObjectType))
    Dim writer As New StringWriter(New StringBuilder)
    serializer.Serialize(writer, ObjectToSerialize)
    Return writer.ToString

  End Function

  ''' <summary>
  '''   Builds an object from Marshaled XML bytes
  ''' </summary>
  ''' <typeparam name="ObjectType">The type of Object you want.</typeparam>
  ''' <param name="data">byte array of Marshaled UTF-8 encoded XML</param>
  ''' <returns>New Object of XML/class being used and type of obtType(of)</returns>
  ''' <remarks></remarks>
  Public Shared Function LoadFromXMLBytes(Of ObjectType)(ByVal data() As Byte) As ObjectType

    If data Is Nothing Then Return Nothing
    Dim StringToDeserialize As String = Encoding.UTF8.GetString(data)

    Dim serializer As New XmlSerializer(GetType(ObjectType))
    Dim reader As New StringReader(StringToDeserialize)

    Dim ObjectReturned As ObjectType
    ObjectReturned = CType(serializer.Deserialize(reader), ObjectType)

    reader.Close()
    reader.Dispose()
    Return ObjectReturned

  End Function

  Public Shared Function LoadFromXMLString(Of ObjectType)(ByVal StringToDeserialize As String) As ObjectType

    Dim serializer As New XmlSerializer(GetType(ObjectType))
    Dim reader As New StringReader(StringToDeserialize)

    Dim ObjectReturned As ObjectType
    ObjectReturned = CType(serializer.Deserialize(reader), ObjectType)

    reader.Close()
    reader.Dispose()
    Return ObjectReturned

  End Function

  Public Shared Function DynamicLoadFromXMLString(ByVal TypeToReturn As Type, ByVal StringToDeserialize As String) As Object

    If StringToDeserialize = "" Then
      Return Nothing
    Else
      Dim loadMI As System.Reflection.MethodInfo = GetType(XMLSerialization).GetMethod("LoadFromXMLString").MakeGenericMethod(TypeToReturn)
      Return loadMI.Invoke(Nothing, New Object() {StringToDeserialize})
    End If

  End Function

End Class


''' <summary>
'''   Extension method module for converting to and from XML.
''' </summary>
''' <remarks></remarks>
Public Module XMLSerializationExtensions

  <Runtime.CompilerServices.Extension()> _
  Public Function XMLSerialize(Of T)(ByVal source As T) As String
    Return XMLSerialization.GetXMLString(Of T)(source)
  End Function

  <Runtime.CompilerServices.Extension()> _
  Public Function XMLDeserialize(Of T)(ByVal [source] As String) As T
    Return XMLSerialization.LoadFromXMLString(Of T)([source])
  End Function

End Module
End Namespace
