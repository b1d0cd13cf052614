Imports ixdeMex.Framework.Core.Serialization
Imports Xunit

Public Class XmlSerializationTests

    Public Class Site
        Public Property Name As String
    End Class

    <Fact>
    Public Sub XMLBytes_RoundTripAccentedText()
        ' Accented letters and an en dash need more than ASCII, so they show whether the bytes
        ' written by GetXMLBytes are read back with the same encoding.
        Dim site As New Site With {.Name = "Mérida – Señal"}

        Dim bytes = XMLSerialization.GetXMLBytes(site)

        Assert.Equal("Mérida – Señal", XMLSerialization.LoadFromXMLBytes(Of Site)(bytes).Name)
    End Sub

End Class
