Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Public Class XMLSerialization

    ' CLASS METHODS
    ''' <summary>
    ''' Serialize object into XML
    ''' </summary>
    ''' <param name="ObjectToSerialize">Object to serialize</param>
    ''' <returns>Object serialized to XML text string</returns>
    Public Shared Function GetXMLString(Of ObjectType)(ByVal ObjectToSerialize As ObjectType) As String
        ' Built per call from the type argument, not the runtime type; undeclared derived
        ' instances make Serialize throw.
        Dim Serial = New XmlSerializer(GetType(ObjectType))
        Dim Writer = New StringWriter(New StringBuilder())
        Serial.Serialize(Writer, ObjectToSerialize)
        ' StringWriter reports UTF-16, so the XML declaration names utf-16.
        Return Writer.ToString
    End Function
    ''' <summary>
    ''' Deserialize XML text into strongly typed object
    ''' </summary>
    ''' <param name="StringToDeserialize">XML text to be deserialized</param>
    ''' <returns>Object definition</returns>
    Public Shared Function LoadFromXMLString(Of ObjectType)(ByVal StringToDeserialize As String) As ObjectType
        Dim Serial = New XmlSerializer(GetType(ObjectType))
        Dim Reader = New StringReader(StringToDeserialize)

        ' Malformed XML or a different root element throws InvalidOperationException.
        Dim ObjectDef = CType(Serial.Deserialize(Reader), ObjectType)
        Reader.Close()
        Reader.Dispose()

        Return ObjectDef
    End Function

End Class
