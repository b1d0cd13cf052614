Imports ixdeMex.Framework.Core

Namespace CommsV2

Public Class TCPClientSettings

#Region "Properties"

    Public Property RemoteHost As String
    Public Property RemotePort As Integer
    Public Property ConnectSynchronously As Boolean = False

    Public Property ProxyServer As ProxyServerSettings

#End Region

#Region "Public Functions"

    Public Function Serialize() As String
        Return Serialization.XMLSerialization.GetXMLString(Of TCPClientSettings)(Me)
    End Function

#End Region

#Region "New()"

    Public Sub New()

    End Sub

    Public Sub New(XMLSerializedObject As String)
        ' Only RemoteHost and RemotePort are copied from the XML. ConnectSynchronously and
        ' ProxyServer keep their defaults here.
        Dim oClientSettins = Serialization.XMLSerialization.LoadFromXMLString(Of TCPClientSettings)(XMLSerializedObject)
        Me.RemoteHost = oClientSettins.RemoteHost
        Me.RemotePort = oClientSettins.RemotePort
    End Sub

#End Region

End Class

End Namespace
