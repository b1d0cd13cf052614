Imports System.Xml.Serialization
Imports ixdeMex.Framework.Core.Serialization


Namespace CommsV2
''' <summary>
''' Holds the settings for the TCPServer.
''' </summary>
Public Class TCPServerSettings

    ''' <summary>
    ''' Hold which port the TCPServer will listen on.
    ''' </summary>
    Public Property ListenPort() As Integer

    ''' <summary>
    ''' Serializes TCPServerSettings into XML.
    ''' </summary>
    Public Function Serialize() As String
        Return XMLSerialization.GetXMLString(Of TCPServerSettings)(Me)
    End Function

    ''' <summary>
    ''' Default consructor of object.
    ''' </summary>
    Sub New()

    End Sub

    ''' <summary>
    ''' Deserializes TCPServerSettings from an XML string.
    ''' </summary>
    ''' <param name="XMLSerializedObject">The XML produced by Serialize.</param>
    Sub New(ByVal XMLSerializedObject As String)
        ' A constructor cannot replace Me, so the XML is loaded into a separate instance and
        ' copied field by field. Any new setting must also be copied here.
        Dim NewSettings As TCPServerSettings = XMLSerialization.LoadFromXMLString(Of TCPServerSettings)(XMLSerializedObject)
        ListenPort = NewSettings.ListenPort
    End Sub

End Class
End Namespace
