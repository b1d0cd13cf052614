' Gives a generic Dictionary an XML form that XmlSerializer can read and write, with each entry
' stored as an item element holding a key element and a value element. A separate XmlSerializer
' for each type fills these elements. WriteXml writes only the item elements, because the
' serializer writes the wrapper element named by XmlRoot. ReadXml consumes the wrapper's start and
' end tags itself. SerializableStringDictionary fixes both types to String.
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports System.Security.Permissions

Namespace Core.Collections

    <Serializable()> _
    <XmlRoot("dictionary")> _
    Public Class SerializableDictionary(Of TKey, TValue)
        Inherits Dictionary(Of TKey, TValue)
        Implements IXmlSerializable

        Public Function GetSchema() As XmlSchema Implements IXmlSerializable.GetSchema
            Return Nothing
        End Function

        Public Sub ReadXml(ByVal reader As XmlReader) Implements IXmlSerializable.ReadXml
            Dim keySerializer As XmlSerializer = New XmlSerializer(GetType(TKey))
            Dim valueSerializer As XmlSerializer = New XmlSerializer(GetType(TValue))
            ' An empty wrapper such as <dictionary/> has no end tag, so after stepping past it the
            ' method must return before ReadEndElement is called.
            Dim wasEmpty As Boolean = reader.IsEmptyElement
            reader.Read()
            If wasEmpty Then Return
            While reader.NodeType <> XmlNodeType.EndElement
                reader.ReadStartElement("item")
                reader.ReadStartElement("key")
                Dim key As TKey = DirectCast(keySerializer.Deserialize(reader), TKey)
                reader.ReadEndElement()
                reader.ReadStartElement("value")
                Dim value As TValue = DirectCast(valueSerializer.Deserialize(reader), TValue)
                reader.ReadEndElement()
                ' Entries are added to whatever the dictionary already holds, and a key that
                ' appears twice in the XML makes Add throw.
                Me.Add(key, value)
                reader.ReadEndElement()
                ' MoveToContent skips the whitespace between items, so the loop test sees either
                ' the next item or the closing wrapper tag.
                reader.MoveToContent()
            End While
            ' Consuming the closing wrapper tag leaves the reader just past this element, which is
            ' where the calling serializer expects it.
            reader.ReadEndElement()
        End Sub

        Public Sub WriteXml(ByVal writer As XmlWriter) Implements IXmlSerializable.WriteXml
            Dim keySerializer As XmlSerializer = New XmlSerializer(GetType(TKey))
            Dim valueSerializer As XmlSerializer = New XmlSerializer(GetType(TValue))
            For Each key As TKey In Me.Keys
                writer.WriteStartElement("item")
                writer.WriteStartElement("key")
                keySerializer.Serialize(writer, key)
                writer.WriteEndElement()
                writer.WriteStartElement("value")
                Dim value As TValue = Me(key)
                valueSerializer.Serialize(writer, value)
                writer.WriteEndElement()
                writer.WriteEndElement()
            Next
        End Sub

    End Class

    <Serializable()> _
    Public Class SerializableStringDictionary
        Inherits SerializableDictionary(Of String, String)
    End Class

End Namespace
